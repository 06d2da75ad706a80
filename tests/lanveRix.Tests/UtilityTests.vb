Imports System.Text
Imports lanveRix.Common.Utility

''' <summary>
''' Base class for test classes here; xUnit builds a new instance per test and disposes it
''' afterwards, so each test gets its own empty folder that is removed when the test ends.
''' </summary>
Public Class TempFiles
    Implements IDisposable
    ''' <summary>
    ''' The Guid in "N" form adds 32 hex digits with no hyphens, so folders of tests running at the
    ''' same time never share a path.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "lanveRixTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>
    ''' Overwrites any file of the same name and returns the full path, ready to hand to the code
    ''' under test.
    ''' </summary>
    Public Function Write(name As String, bytes As Byte()) As String
        Dim p As String = Path.Combine(Folder, name)
        File.WriteAllBytes(p, bytes)
        Return p
    End Function

    Public Function Write(name As String, text As String) As String
        ' Encoding.UTF8.GetBytes emits no byte order mark, so the file holds only the text's own
        ' bytes.
        Return Write(name, Encoding.UTF8.GetBytes(text))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete also removes every file the test wrote.
        Directory.Delete(Folder, True)
    End Sub
End Class

Public Class FileReaderTests
    Inherits TempFiles

    <Fact>
    Public Sub ReadsWholeTextAndLines()
        ' Mixed LF and CRLF endings check that Comment returns the text unchanged while Comments
        ' splits on both, with no empty entry after the final LF.
        Dim p As String = Write("a.txt", "one" & vbLf & "two" & vbCrLf & "three" & vbLf)
        Dim reader As New FileReader(p, True)
        Assert.Equal("one" & vbLf & "two" & vbCrLf & "three" & vbLf, reader.Comment)
        Assert.Equal({"one", "two", "three"}, reader.Comments)
        ' An empty file yields no lines.
        Assert.Empty(New FileReader(Write("empty.txt", ""), True).Comments)
    End Sub

    <Fact>
    Public Sub CodePageReadsNonUtf8File()
        Dim p As String = Write("w.txt", New Byte() {&H63, &H61, &H66, &HE9})
        ' The code page overload decodes through Windows-1252 rather than UTF-8, and
        ' CurrentEncoding reports the code page used.
        Dim reader As New FileReader(p, 1252, True)
        Assert.Equal("café", reader.Comment)
        Assert.Equal(1252, reader.CurrentEncoding.CodePage)
    End Sub

    <Fact>
    Public Sub MissingFileIsEmptyOrThrows()
        Dim p As String = Path.Combine(Folder, "missing.txt")
        ' With False a missing file reads as empty text and no lines; with True the same path
        ' throws once Comments is read.
        Assert.Equal("", New FileReader(p, False).Comment)
        Assert.Empty(New FileReader(p, False).Comments)
        Assert.Throws(Of FileNotFoundException)(Function() New FileReader(p, True).Comments)
    End Sub
End Class

Public Class SerializerTests
    Inherits TempFiles

    <Fact>
    Public Sub SavesAndLoadsBack()
        Dim p As String = Path.Combine(Folder, "obj.bin")
        Dim list As New List(Of String) From {"a", "b"}
        ' False means do not overwrite; the file does not exist yet, so the write succeeds.
        Serializer.Serialize(list, p, False)
        Assert.Equal(list, Serializer.Deserialize(p))
    End Sub

    <Fact>
    Public Sub RefusesExistingFileAndUnserializableType()
        Dim p As String = Write("exists.bin", "x")
        ' An existing target with overwrite off raises FileExistException carrying the path.
        Dim ex = Assert.Throws(Of Serializer.FileExistException)(Sub() Serializer.Serialize("text", p, False))
        Assert.Equal(p, ex.FileName)
        ' With overwrite on, the same path is replaced and reads back as the new value.
        Serializer.Serialize("text", p, True)
        Assert.Equal("text", Serializer.Deserialize(p))
        ' XmlDocument is refused with CannotSerializeException naming the rejected type.
        Dim cannot = Assert.Throws(Of Serializer.CannotSerializeException)(Sub() Serializer.Serialize(New Xml.XmlDocument(), p, True))
        Assert.Equal(GetType(Xml.XmlDocument), cannot.Type)
    End Sub

    <Fact>
    Public Sub DeserializeOfMissingFileThrows()
        Assert.Throws(Of FileNotFoundException)(Function() Serializer.Deserialize(Path.Combine(Folder, "none.bin")))
    End Sub
End Class

Public Class LanguageServiceTests
    Inherits TempFiles

    ''' <summary>
    ''' Settings set "%" as the placeholder, "|" as the line break marker and German as the starting
    ''' language.
    ''' </summary>
    Private Const LanguageXml As String =
        "<Languages><Settings>" &
        "<Setting name=""REPLACE"" value=""%""/><Setting name=""NEWLINE"" value=""|""/><Setting name=""LANG"" value=""German""/>" &
        "</Settings>" &
        "<Language name=""English""><Items kind=""Common""><Item name=""Hello"" value=""Hello|World""/></Items>" &
        "<Items kind=""Message""><Item name=""Saved"" value=""% saved""/></Items></Language>" &
        "<Language name=""German""><Items kind=""Common""><Item name=""Hello"" value=""Hallo|Welt""/></Items>" &
        "<Items kind=""Message""><Item name=""Saved"" value=""% gespeichert""/></Items></Language>" &
        "</Languages>"

    <Fact>
    Public Sub LooksUpTextsOfTheChosenLanguage()
        Dim service As New LanguageService(Write("lang.xml", LanguageXml))
        Assert.Equal("German", service.Language)
        Assert.Equal("%", service.Replace)
        ' The indexer turns each "|" into vbCrLf.
        Assert.Equal("Hallo" & vbCrLf & "Welt", service("Hello"))
        service.Language = "English"
        Assert.Equal("Hello" & vbCrLf & "World", service("Hello"))
        ' "%" is left in place; the indexer does not fill the placeholder.
        Assert.Equal("% saved", service("Saved"))
    End Sub

    <Fact>
    Public Sub UnknownLanguageOrItemThrows()
        Dim service As New LanguageService(Write("lang.xml", LanguageXml))
        Assert.Throws(Of LanguageService.InvalidateLanguageNameException)(Sub() service.Language = "French")
        Assert.Throws(Of LanguageService.InvalidateItemNameException)(Function() service("Nothing"))
        ' ShowMessage with an unknown item returns Cancel instead of throwing.
        Assert.Equal(DialogResult.Cancel, service.ShowMessage("Nothing", MsgBoxStyle.OkOnly, "Title"))
        ' A missing file still constructs, but every lookup then throws.
        Dim empty As New LanguageService(Path.Combine(Folder, "none.xml"))
        Assert.Throws(Of LanguageService.InvalidateItemNameException)(Function() empty("Hello"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheChoiceBack()
        Dim p As String = Write("lang.xml", LanguageXml)
        Dim service As New LanguageService(p)
        service.Language = "English"
        ' Save writes the current language back, so a fresh instance reading the same file starts
        ' in English.
        service.Save()
        Assert.Equal("English", New LanguageService(p).Language)
    End Sub

    <Fact>
    Public Sub MenuItemClickRaisesLanguageChanged()
        Dim service As New LanguageService(Write("lang.xml", LanguageXml))
        Dim items = service.MenuItems
        ' One item per Language element, in document order.
        Assert.Equal({"English", "German"}, items.Select(Function(i) i.Language))
        Dim chosen As String = Nothing
        AddHandler items(0).LanguageChanged, Sub(sender, language) chosen = language
        ' PerformClick raises LanguageChanged with that item's language name.
        items(0).PerformClick()
        Assert.Equal("English", chosen)
    End Sub
End Class

Public Class AsmInfoExplorerTests
    <Fact>
    Public Sub ReadsAnAssembly()
        Dim info As New AsmInfoExplorer(GetType(FileReader).Assembly)
        Assert.Equal("lanveRixCommon", info.Title)
        Assert.Equal(New Version(1, 0, 0, 0), info.Version)
        Assert.Equal("1.0.0", info.DisplayVersion)
        Assert.True(info.ReferenceAssemblies.ContainsKey("System.Windows.Forms"))
    End Sub

    <Fact>
    Public Sub ReadsAFileInItsOwnDomain()
        ' Unlike the Assembly overload, the path overload gives an empty ReferenceAssemblies.
        Dim info As New AsmInfoExplorer(GetType(FileReader).Assembly.Location)
        Assert.Equal("lanveRixCommon", info.Title)
        Assert.Equal("lanveRixCommon", info.Product)
        Assert.Equal(New Version(1, 0, 0, 0), info.Version)
        Assert.Empty(info.ReferenceAssemblies)
        Assert.Throws(Of FileNotFoundException)(Function() New AsmInfoExplorer(Path.Combine(Path.GetTempPath(), "none.dll")))
    End Sub
End Class
