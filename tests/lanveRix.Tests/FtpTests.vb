Imports System.Net
Imports System.Text
Imports lanveRix.Common.Utility

''' <summary>
''' Runs against the loopback FTP server that stubs/ftp/ftpserver.sh starts; each test works in
''' a new folder of its own.
''' </summary>
Public Class FtpTests
    ''' <summary>
    ''' A new name per test instance, so tests never share server folders.
    ''' </summary>
    Private ReadOnly Folder As String = "t" & Guid.NewGuid().ToString("N")

    ''' <summary>
    ''' Only an unset variable falls back; an empty one is used as it is.
    ''' </summary>
    Private Shared Function Setting(name As String, fallback As String) As String
        Return If(Environment.GetEnvironmentVariable(name), fallback)
    End Function

    ''' <summary>
    ''' CInt throws on a port variable that is not a number.
    ''' </summary>
    Private Function Client() As FTP
        Dim ftp As New FTP(Setting("FTP_HOST", "127.0.0.1"), CInt(Setting("FTP_PORT", "2121")),
                           Setting("FTP_USER", "lanveftp"), Setting("FTP_PASSWORD", "lanveRix-ftp-test"), "/")
        ' Makes and enters the test's folder, so the tests' relative names resolve inside it.
        ftp.MakeDirectory(Folder)
        ftp.CDIN(Folder)
        Return ftp
    End Function

    ' Mono sends SIZE without switching to binary, so the server counts line ends as CRLF:
    ' the content has none, so that sizes compare.
    Private Shared Sub Upload(ftp As FTP, name As String, text As String)
        ' ASCII bytes, so the lengths the tests compare equal the number of characters.
        Using stm As New MemoryStream(Encoding.ASCII.GetBytes(text))
            ftp.Upload(stm, name, True)
        End Using
    End Sub

    Private Shared Function Download(ftp As FTP, name As String) As String
        ' Both the response and its reader are disposed; a missing file throws the WebException
        ' that the transfer test expects.
        Using rspn As FtpWebResponse = ftp.Download(name, True), reader As New StreamReader(rspn.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub ListsAndChangesFolders()
        Dim ftp As FTP = Client()
        Upload(ftp, "a.txt", "abc")
        ftp.MakeDirectory("sub")
        ' Sorted by name, since the server's listing order is not relied on.
        Dim items = ftp.Items.OrderBy(Function(i) i.Name).ToArray()
        Assert.Equal({"a.txt", "sub"}, items.Select(Function(i) i.Name))
        Assert.Equal(FTP.FileSystemItemKind.File, items(0).Kind)
        ' Three bytes, the length of abc.
        Assert.Equal(3L, items(0).Length)
        Assert.Equal("-rw-", items(0).Attributes.Substring(0, 4))
        Assert.Equal(FTP.FileSystemItemAccess.Read Or FTP.FileSystemItemAccess.Write, items(0).UserAccess)
        Assert.InRange(items(0).Date, Now.AddDays(-1), Now.AddDays(1))
        Assert.Equal(FTP.FileSystemItemKind.Directory, items(1).Kind)
        Assert.Equal("/home/" & Setting("FTP_USER", "lanveftp"), ftp.Path)
        ftp.CDIN(items(1))
        Assert.Empty(ftp.Items)
        ftp.CDUP()
        Assert.Equal(2, ftp.Items.Length)
        ' A file's own listing has no "total" line before it.
        ftp.Uri = New Uri(ftp.Uri, "a.txt")
        Assert.Equal({"a.txt"}, ftp.Items.Select(Function(i) i.Name))
    End Sub

    <Fact>
    Public Sub TransfersRenamesAndDeletesFiles()
        Dim ftp As FTP = Client()
        ' A round trip through the server, then rename and delete, with IsExist checked before and
        ' after each step.
        Upload(ftp, "data.txt", "0123456789")
        Assert.Equal("0123456789", Download(ftp, "data.txt"))
        Assert.Equal(10L, ftp.GetFileSize("data.txt"))
        Assert.InRange(ftp.GetFileDate("data.txt"), Now.AddDays(-1), Now.AddDays(1))
        Assert.True(ftp.IsExist("data.txt"))
        Assert.False(ftp.IsExist("missing.txt"))
        Assert.True(ftp.Rename("data.txt", "renamed.txt"))
        Assert.False(ftp.IsExist("data.txt"))
        Assert.True(ftp.IsExist("renamed.txt"))
        ftp.Delete("renamed.txt")
        Assert.Empty(ftp.Items)
        Assert.Throws(Of WebException)(Function() Download(ftp, "renamed.txt"))
    End Sub

    <Fact>
    Public Sub ParsesListingLines()
        ' The three permission groups rwx, r-x and --- map to the user, group and global access
        ' flags in that order.
        Dim file As New FTP.FileSystemItem("-rwxr-x---   1 anna  staff    1234 Jan 10  2020 run.sh")
        Assert.Equal("run.sh", file.Name)
        Assert.Equal(FTP.FileSystemItemKind.File, file.Kind)
        Assert.Equal(1234L, file.Length)
        Assert.Equal("anna", file.OwnerUser)
        Assert.Equal("staff", file.OwnerGroup)
        Assert.Equal(FTP.FileSystemItemAccess.Read Or FTP.FileSystemItemAccess.Write Or FTP.FileSystemItemAccess.Execute, file.UserAccess)
        Assert.Equal(FTP.FileSystemItemAccess.Read Or FTP.FileSystemItemAccess.Execute, file.GroupAccess)
        Assert.Equal(FTP.FileSystemItemAccess.None, file.GlobalAccess)
        ' A listing with a year gives that date at midnight.
        Assert.Equal(New Date(2020, 1, 10), file.Date)
        Dim folder As New FTP.FileSystemItem("drwxr-xr-x 2 anna staff 4096 Jan  1 00:00 docs")
        Assert.Equal(FTP.FileSystemItemKind.Directory, folder.Kind)
        ' A listing with a time but no year is taken in the current year.
        Assert.Equal(New Date(Now.Year, 1, 1), folder.Date)
        Dim future As Date = Now.AddDays(2)
        Dim later As New FTP.FileSystemItem("-rw-r--r-- 1 anna staff 0 " & future.ToString("MMM d", Globalization.CultureInfo.InvariantCulture) & " 23:59 later.txt")
        ' If that date lies in the future, as two days ahead does here, the year before is used.
        Assert.Equal(Now.Year - 1, later.Date.Year)
        ' Inner double spaces in a name are kept.
        Assert.Equal("my  notes.txt", New FTP.FileSystemItem("-rw-r--r-- 1 anna staff 5 Jan 10  2020 my  notes.txt").Name)
        ' For a symbolic link the name stops before the arrow and target.
        Assert.Equal("latest", New FTP.FileSystemItem("lrwxrwxrwx 1 anna staff 6 Jan 10  2020 latest -> run.sh").Name)
    End Sub
End Class
