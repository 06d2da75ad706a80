Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Namespace Utility
''' <summary>
''' Keeps each language of one XML file as a DictionaryEntry of its name and a Hashtable of item
''' texts; Language picks one, Item and ShowMessage read it, and Save writes the choice back to the
''' file's LANG setting.
''' </summary>
Public Class LanguageService
    Private m_Languages As ArrayList
    ''' <summary>
    ''' Until a language is chosen this is an empty entry, so the Language getter returns Nothing.
    ''' </summary>
    Private m_Language As DictionaryEntry
    Private m_Replace As String
    ''' <summary>
    ''' Marker turned into CRLF in item texts as they load; it defaults to # unless a NEWLINE
    ''' setting overrides it.
    ''' </summary>
    Private m_Newline As String
    ''' <summary>
    ''' The LANG Setting node inside the loaded document, kept so that Save can change it and write
    ''' that document back.
    ''' </summary>
    Private m_xnLang As XmlNode
    Private m_fileName As String
    Private m_miLangs As ArrayList

    Public ReadOnly Property Newline() As String
        Get
            Newline = m_Newline
        End Get
    End Property
    Public ReadOnly Property Replace() As String
        Get
            Replace = m_Replace
        End Get
    End Property
    Public Property Language() As String
        Get
            Language = m_Language.Key
        End Get
        Set(ByVal value As String)
            Dim de As DictionaryEntry
            Dim blnFound As Boolean = False

            ' First match wins; an unknown name throws and leaves the current language as it was.
            For Each de In m_Languages
                If de.Key = value Then
                    blnFound = True
                    Exit For
                End If
            Next

            If blnFound Then
                m_Language = de
            Else
                Throw New InvalidateLanguageNameException(value)
            End If
        End Set
    End Property
    Default Public ReadOnly Property Item(ByVal Name As String) As String
        Get
            ' With no language chosen the key is Nothing, which VB's late-bound comparison treats
            ' as equal to an empty string.
            If m_Language.Key = "" Then Throw New InvalidateItemNameException("[EMPTY]", Name)
            Dim ht As Hashtable = m_Language.Value
            If ht.ContainsKey(Name) Then
                Item = ht(Name)
            Else
                Throw New InvalidateItemNameException(m_Language.Key, Name)
            End If
        End Get
    End Property
    Public ReadOnly Property MenuItems() As LanguageMenuItem()
        Get
            Return CType(m_miLangs.ToArray(GetType(LanguageMenuItem)), LanguageMenuItem())
        End Get
    End Property
    ''' <summary>
    ''' A missing file leaves an empty service; any exception while loading is swallowed, so the
    ''' object keeps what was read before it.
    ''' </summary>
    Public Sub New(ByVal xmlLan As String)
        Dim doc As New XmlDocument
        Try
            m_Replace = "@"
            m_Newline = "#"
            m_Languages = New ArrayList
            m_miLangs = New ArrayList

            If File.Exists(xmlLan) Then
                m_fileName = xmlLan
                doc.Load(xmlLan)
                Load(doc)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes only when the file had a LANG setting whose value differs from the current language.
    ''' </summary>
    Public Sub Save()
        If m_xnLang IsNot Nothing Then
            Dim attr As XmlAttribute = m_xnLang.Attributes("value")
            If attr IsNot Nothing AndAlso attr.Value <> Language Then
                attr.Value = Language
                attr.OwnerDocument.Save(m_fileName)
            End If
        End If
    End Sub
    Private Sub Load(ByVal docLan As XmlDocument)
        Dim node As XmlNode
        Dim de As DictionaryEntry
        Dim nxl As XmlNode
        Dim nxlsp As XmlNodeList

        Dim strLang As String = String.Empty

        'Setting
        nxl = docLan.SelectSingleNode("//Languages/Settings")
        ' Settings come first so that NEWLINE applies when item texts are converted.
        If nxl IsNot Nothing Then strLang = LoadSetting(nxl)

        'Languages
        nxlsp = docLan.SelectNodes("//Languages/Language")
        For Each node In nxlsp
            de = LoadLanguage(node)
            m_Languages.Add(de)
            m_miLangs.Add(New LanguageMenuItem(de.Key))
        Next

        ' The language is chosen only once m_Languages is full, since the setter searches it; an
        ' unknown LANG name throws, and the constructor swallows that.
        If strLang IsNot Nothing AndAlso strLang.Length > 0 Then Language = strLang
    End Sub
    Private Function LoadSetting(ByVal xnSetting As XmlNode) As String
        Dim node As XmlNode
        Dim nxlsp As XmlNodeList
        nxlsp = xnSetting.SelectNodes("Setting")

        LoadSetting = String.Empty
        For Each node In nxlsp
            ' A Setting missing its name or value attribute throws and ends the load; a later
            ' Setting of the same name overrides an earlier one.
            Select Case node.Attributes("name").Value
                Case "REPLACE"
                    m_Replace = node.Attributes("value").Value
                Case "NEWLINE"
                    m_Newline = node.Attributes("value").Value
                Case "LANG"
                    m_xnLang = node
                    LoadSetting = node.Attributes("value").Value
            End Select
        Next
    End Function
    Private Function LoadLanguage(ByVal xnLanguage As XmlNode) As DictionaryEntry
        Dim de As DictionaryEntry
        Dim ht As Hashtable

        ht = LoadLanguageInfo(xnLanguage)
        de = New DictionaryEntry(xnLanguage.Attributes("name").Value, ht)
        LoadLanguage = de
    End Function
    Private Function LoadLanguageInfo(ByVal xnLan As XmlNode) As Hashtable
        Dim ht As New Hashtable
        ' The first text for a name wins, so an item in Common hides one of the same name in any
        ' later kind.
        LoadLanguageInfo(xnLan, "Common", ht)
        LoadLanguageInfo(xnLan, "Message", ht)
        LoadLanguageInfo(xnLan, "Platform", ht)
        LoadLanguageInfo(xnLan, "MenuLang", ht)
        LoadLanguageInfo(xnLan, "About", ht)
        LoadLanguageInfo = ht
    End Function
    Private Sub LoadLanguageInfo(ByVal xnLan As XmlNode, ByVal Kind As String, ByRef ht As Hashtable)
        Dim nxl As XmlNode
        Dim nxlsp As XmlNodeList
        Dim strT As String

        nxl = xnLan.SelectSingleNode("Items [@kind = '" & Kind & "']")

        If Not nxl Is Nothing Then
            nxlsp = nxl.SelectNodes("Item")
            For Each node As XmlNode In nxlsp
                If Not ht.ContainsKey(node.Attributes("name").Value) Then
                    ' With the default marker, Line1#Line2 becomes Line1, CRLF, Line2.
                    strT = node.Attributes("value").Value.Replace(m_Newline, vbCrLf)
                    ht.Add(node.Attributes("name").Value, strT)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Every placeholder becomes the Replace argument, so item Save @ now? with a.txt shows Save
    ''' a.txt now?; any failure, such as an unknown item, shows nothing and returns Cancel.
    ''' </summary>
    Public Function ShowMessage(ByVal Name As String, ByVal Style As MsgBoxStyle, ByVal Title As String, Optional ByVal Replace As String = "") As DialogResult
        Dim msg As String

        Try
            msg = Item(Name)
            msg = msg.Replace(m_Replace, Replace)
            ' MsgBoxResult and DialogResult give each button the same number, so the conversion
            ' keeps the choice.
            ShowMessage = MsgBox(msg, Style, Title)
        Catch ex As Exception
            ShowMessage = DialogResult.Cancel
        End Try
    End Function

#Region " Language Exception "
    Public Class InvalidateLanguageNameException
        Inherits Exception

        Public Sub New(ByVal LanguageName As String)
            MyBase.New(LanguageName & " language information was not statmented in Language.xml." & vbCrLf & _
                       "Pleas reset Langeag.xml and try again.")
        End Sub
    End Class
    Public Class InvalidateItemNameException
        Inherits Exception

        Public Sub New(ByVal LanguageName As String, ByVal ItemName As String)
            MyBase.New(ItemName & " item name in " & LanguageName & " language information was not statmented in Language.xml." & vbCrLf & _
                       "Pleas reset Langeag.xml and try again.")
        End Sub
    End Class
#End Region

    Public Interface ILanguageService
        Sub ChangeLanguage()
    End Interface
    ''' <summary>
    ''' The constructor sets no Text, so the caller must label the item.
    ''' </summary>
    Public Class LanguageMenuItem
        Inherits MenuItem
        Implements ICloneable

        Private m_Lang As String

        Public Event LanguageChanged(ByVal sender As Object, ByVal Language As String)

        Public ReadOnly Property Language() As String
            Get
                Return m_Lang
            End Get
        End Property

        Public Sub New(ByVal Lang As String)
            m_Lang = Lang
        End Sub
        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
            ' Base first, so Click handlers run before LanguageChanged.
            MyBase.OnClick(e)

            RaiseEvent LanguageChanged(Me, m_Lang)
        End Sub

#Region " ICloneable "
        ''' <summary>
        ''' The copy carries only the language name, none of the text or handlers.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return New LanguageMenuItem(m_Lang)
        End Function
#End Region
    End Class
End Class
End Namespace
