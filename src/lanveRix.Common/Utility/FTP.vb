Imports System.IO
Imports System.Net

Namespace Utility
Public Class FTP
    ''' <summary>
    ''' Default FTP control port; the parameterless constructor puts it into the builder, and other
    ''' constructors may replace it.
    ''' </summary>
    Public Const CST_URI_PORT As Integer = 21
    ''' <summary>
    ''' Shared by every FTP instance, in seconds. GetResponse turns zero or a negative value into an
    ''' infinite request timeout, and any other value into milliseconds: 30 becomes 30000.
    ''' </summary>
    Private Shared m_Timeout As Integer

    ''' <summary>
    ''' Holds scheme, host, port, credentials and current directory path; every request URI is built
    ''' from it, so the properties and CDUP/CDIN change the target of later requests.
    ''' </summary>
    Private m_UriBuilder As UriBuilder

    Public Property Uri() As Uri
        Get
            Uri = m_UriBuilder.Uri
        End Get
        Set(ByVal value As Uri)
            ' Replaces the whole builder, so host, credentials and path set earlier are lost and
            ' come only from value.
            m_UriBuilder = New UriBuilder(value)
        End Set
    End Property
    Public Property Host() As String
        Get
            Host = m_UriBuilder.Host
        End Get
        Set(ByVal value As String)
            m_UriBuilder.Host = value
        End Set
    End Property
    Public Property Port() As Integer
        Get
            Port = m_UriBuilder.Port
        End Get
        Set(ByVal value As Integer)
            m_UriBuilder.Port = value
        End Set
    End Property
    Public Property UserName() As String
        Get
            UserName = m_UriBuilder.UserName
        End Get
        Set(ByVal value As String)
            m_UriBuilder.UserName = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Password = m_UriBuilder.Password
        End Get
        Set(ByVal value As String)
            m_UriBuilder.Password = value
        End Set
    End Property

    Public Shared Property Timeout() As Integer
        Get
            Return m_Timeout
        End Get
        Set(ByVal value As Integer)
            m_Timeout = value
        End Set
    End Property
    ''' <summary>
    ''' Bit flags combined with Or in GetAccess: "r-x" gives Read Or Execute = 5.
    ''' </summary>
    Public Enum FileSystemItemAccess
        None = 0
        Read = 1
        Write = 2
        Execute = 4
    End Enum
    Public Enum FileSystemItemKind
        File = 0
        Directory
    End Enum
    ''' <summary>
    ''' Callers reading a Download result use this and must still close the response when done.
    ''' </summary>
    Public Overloads Shared Function GetStream(ByVal rspn As FtpWebResponse) As Stream
        Return rspn.GetResponseStream
    End Function
    Public Overloads Shared Function GetStream(ByVal reqs As FtpWebRequest) As Stream
        Return reqs.GetRequestStream
    End Function
    ''' <summary>
    ''' One entry of a Unix-style LIST line: permission string, link count, owner, group, size,
    ''' month, day, time or year, then the name.
    ''' </summary>
    Public Class FileSystemItem
        Private m_Name As String
        Private m_Kind As FileSystemItemKind
        Private m_Length As Long
        Private m_accUsr As FileSystemItemAccess
        Private m_accGrp As FileSystemItemAccess
        Private m_accAll As FileSystemItemAccess
        Private m_timeStamp As Date
        Private m_User As String
        Private m_Group As String
        Private m_Attributes As String

        Public ReadOnly Property Name() As String
            Get
                Name = m_Name
            End Get
        End Property
        Public ReadOnly Property Kind() As FileSystemItemKind
            Get
                Kind = m_Kind
            End Get
        End Property
        Public ReadOnly Property UserAccess() As FileSystemItemAccess
            Get
                UserAccess = m_accUsr
            End Get
        End Property
        Public ReadOnly Property GroupAccess() As FileSystemItemAccess
            Get
                GroupAccess = m_accGrp
            End Get
        End Property
        Public ReadOnly Property GlobalAccess() As FileSystemItemAccess
            Get
                GlobalAccess = m_accAll
            End Get
        End Property
        Public ReadOnly Property [Date]() As Date
            Get
                [Date] = m_timeStamp
            End Get
        End Property
        Public ReadOnly Property DateString() As String
            Get
                DateString = m_timeStamp.ToString("yyyy-MM-dd HH:mm:ss")
            End Get
        End Property
        Public ReadOnly Property Length() As Long
            Get
                Length = m_Length
            End Get
        End Property
        Public ReadOnly Property OwnerUser() As String
            Get
                OwnerUser = m_User
            End Get
        End Property
        Public ReadOnly Property OwnerGroup() As String
            Get
                OwnerGroup = m_Group
            End Get
        End Property
        Public ReadOnly Property Attributes() As String
            Get
                Attributes = m_Attributes
            End Get
        End Property

        ''' <summary>
        ''' Splitting on single spaces leaves empty strings between padded columns. Those empty
        ''' strings are dropped until eight keys are collected, so the indexes used in Initialize
        ''' line up.
        ''' </summary>
        Public Sub New(ByVal List As String)
            Dim vs() As String
            Dim ss As String
            Dim lstKeys As New Collections.Generic.List(Of String)

            vs = List.Split(Space(1))
            For Each ss In vs
                ' From the name on (the ninth key), empty keys stay, so that the name keeps its spaces.
                If Not String.IsNullOrEmpty(ss) OrElse lstKeys.Count > 8 Then lstKeys.Add(ss)
            Next

            Initialize(lstKeys.ToArray)
        End Sub

        ''' <summary>
        ''' Needs at least nine keys; a shorter line throws IndexOutOfRangeException. Key 1, the
        ''' link count, is not used.
        ''' </summary>
        Private Sub Initialize(ByVal Keys() As String)
            InitializeItemKind(Keys(0))
            m_User = Keys(2)
            m_Group = Keys(3)
            ' Key 4 is converted implicitly from string to Long, so a non-numeric size throws.
            m_Length = Keys(4)
            ' Rejoins everything from key 8 with single spaces: keys "my", "file.txt" give "my
            ' file.txt".
            m_Name = String.Join(Space(1), Keys, 8, Keys.Length - 8)
            ' For a symbolic link listed as "link -> target", only "link" is kept.
            If Keys(0).StartsWith("l") AndAlso m_Name.Contains(" -> ") Then m_Name = m_Name.Remove(m_Name.IndexOf(" -> "))
            ' The string from GetDateString is converted implicitly to Date here.
            m_timeStamp = GetDateString(Keys)
        End Sub
        Private Sub InitializeItemKind(ByVal Key As String)
            Dim sKind, sUsrAcc, sGrpAcc, sAllAcc As String

            ' Reads the first ten characters: type letter, then three rwx triples for user, group
            ' and others.
            sKind = Key.Substring(0, 1)
            sUsrAcc = Key.Substring(1, 3)
            sGrpAcc = Key.Substring(4, 3)
            sAllAcc = Key.Substring(7, 3)
            m_Attributes = sKind & sUsrAcc & sGrpAcc & sAllAcc
            ' Only a "d" (any case) gives Directory; links and every other type letter count as
            ' File.
            m_Kind = IIf(String.Compare(sKind, "d", True) = 0, FileSystemItemKind.Directory, FileSystemItemKind.File)
            m_accUsr = GetAccess(sUsrAcc)
            m_accGrp = GetAccess(sGrpAcc)
            m_accAll = GetAccess(sAllAcc)
        End Sub
        ''' <summary>
        ''' Keys 5 and 6 are month and day. Key 7 is either a year, used as is, or an hh:mm time. A
        ''' time means the year is missing, so GetYear supplies one and it goes before the time.
        ''' </summary>
        Private Function GetDateString(ByVal Keys() As String) As String
            Dim sReturn As String

            sReturn = Keys(5) & Space(1) & Keys(6) & Space(1)
            If Keys(7).IndexOf(":") >= 0 Then
                sReturn &= GetYear(sReturn) & Space(1)
            End If
            sReturn &= Keys(7)

            Return sReturn
        End Function
        ''' <summary>
        ''' Appends the current year and parses the result. If that date would lie in the future,
        ''' the entry must be from last year, so the year is decremented. The parse depends on the
        ''' current culture and throws if it fails.
        ''' </summary>
        Private Function GetYear(ByVal strUnfinishedDate As String) As String
            Dim intYear As Integer = Now.Year
            Dim sReturn As String = strUnfinishedDate & CStr(intYear)
            Dim dtReturn As Date = CDate(sReturn)
            If dtReturn > Now Then
                intYear -= 1
            End If
            Return intYear.ToString
        End Function
        ''' <summary>
        ''' Checks fixed positions 0, 1 and 2 for r, w and x; "-" or any other letter sets no bit.
        ''' </summary>
        Private Function GetAccess(ByVal Key As String) As FileSystemItemAccess
            Dim accReturn As FileSystemItemAccess = FileSystemItemAccess.None
            If String.Compare(Key(0), "r", True) = 0 Then
                accReturn = accReturn Or FileSystemItemAccess.Read
            End If
            If String.Compare(Key(1), "w", True) = 0 Then
                accReturn = accReturn Or FileSystemItemAccess.Write
            End If
            If String.Compare(Key(2), "x", True) = 0 Then
                accReturn = accReturn Or FileSystemItemAccess.Execute
            End If

            Return accReturn
        End Function
    End Class

    Public Sub New()
        m_UriBuilder = New UriBuilder
        ' Sets the ftp scheme so that the URIs the builder produces go to FtpWebRequest.
        m_UriBuilder.Scheme = Uri.UriSchemeFtp
        m_UriBuilder.Port = CST_URI_PORT
    End Sub
    Public Sub New(ByVal Uri As Uri)
        ' The defaults from Me.New are overwritten right after, so scheme and port come from the
        ' given Uri.
        Me.New()
        m_UriBuilder = New UriBuilder(Uri)
    End Sub
    Public Sub New(ByVal Host As String, ByVal UserName As String, ByVal Password As String)
        Me.New()
        m_UriBuilder.Host = Host
        m_UriBuilder.UserName = UserName
        m_UriBuilder.Password = Password
    End Sub
    Public Sub New(ByVal Host As String, ByVal Port As Integer, ByVal UserName As String, ByVal Password As String, ByVal Path As String)
        Me.New(Host, UserName, Password)
        m_UriBuilder.Port = Port
        ' Path should end with "/". Requests resolve FileName relative to it, and without the
        ' slash its last segment would be replaced.
        m_UriBuilder.Path = Path
    End Sub

    ''' <summary>
    ''' Strips the trailing slash and then cuts after the previous one: "/a/b/" becomes "/a/". "/a/"
    ''' has its only slash at index 0, so the path becomes empty. A path of length 0 or 1 is left
    ''' unchanged.
    ''' </summary>
    Public Sub CDUP()
        If m_UriBuilder.Path.Length > 1 Then
            m_UriBuilder.Path = m_UriBuilder.Path.Remove(m_UriBuilder.Path.Length - 1)
            Dim intPos As Integer = m_UriBuilder.Path.LastIndexOf("/")
            If intPos > 0 Then
                m_UriBuilder.Path = m_UriBuilder.Path.Remove(intPos + 1)
            Else
                m_UriBuilder.Path = String.Empty
            End If
        End If
    End Sub
    Public Sub CDIN(ByVal DirectoryName As String)
        ' Keeps the trailing "/" that relative resolution in GetResponse relies on.
        m_UriBuilder.Path &= DirectoryName & "/"
    End Sub
    Public Sub CDIN(ByVal fsi As FileSystemItem)
        ' Entries whose Kind is File are ignored.
        If fsi.Kind = FileSystemItemKind.Directory Then CDIN(fsi.Name)
    End Sub
    ''' <summary>
    ''' The response is returned open; the caller reads its stream and must close it.
    ''' </summary>
    Public Function Download(ByVal FileName As String, ByVal UseBinary As Boolean) As FtpWebResponse
        Return GetResponse("RETR", FileName, UseBinary)
    End Function
    ''' <summary>
    ''' With no file name, the current Uri itself is retrieved.
    ''' </summary>
    Public Function Download(ByVal UseBinary As Boolean) As FtpWebResponse
        Return GetResponse("RETR", , UseBinary)
    End Function
    ''' <summary>
    ''' Copies stm from its current position to the end. stm is not closed here.
    ''' </summary>
    Public Sub Upload(ByVal stm As Stream, ByVal FileName As String, ByVal UseBinary As Boolean)
        Dim rspn As FtpWebResponse
        rspn = GetResponse("STOR", FileName, UseBinary, stm)
        CloseResponse(rspn)
    End Sub
    Public Sub Upload(ByVal stm As Stream, ByVal UseBinary As Boolean)
        Dim rspn As FtpWebResponse
        rspn = GetResponse("STOR", , UseBinary, stm)
        CloseResponse(rspn)
    End Sub
    Public Function GetFileSize(ByVal FileName As String) As Long
        Dim lngSize As Long = 0
        Dim rspn As FtpWebResponse
        Dim vs() As String
        ' A successful SIZE reply reads like "213 4096". The second space-separated token, "4096",
        ' is converted to Long. If the reply has any other status, the result is 0.
        rspn = GetResponse("SIZE", FileName)
        If rspn.StatusCode = FtpStatusCode.FileStatus Then
            vs = rspn.StatusDescription.Split(Space(1))
            lngSize = vs(1)
        End If
        CloseResponse(rspn)
        Return lngSize
    End Function
    Public Function GetFileSize() As Long
        Dim lngSize As Long = 0
        Dim rspn As FtpWebResponse
        Dim vs() As String
        rspn = GetResponse("SIZE")
        If rspn.StatusCode = FtpStatusCode.FileStatus Then
            vs = rspn.StatusDescription.Split(Space(1))
            lngSize = vs(1)
        End If
        CloseResponse(rspn)
        Return lngSize
    End Function
    Public Function GetFileDate(ByVal FileName As String) As Date
        Dim dtFileDate As Date = Date.MinValue
        Dim rspn As FtpWebResponse = GetResponse("MDTM", FileName)
        ' Date.MinValue is returned when the reply is not status 213.
        If rspn.StatusCode = FtpStatusCode.FileStatus Then dtFileDate = rspn.LastModified
        CloseResponse(rspn)
        Return dtFileDate
    End Function
    Public Function GetFileDate() As Date
        Dim dtFileDate As Date = Date.MinValue
        Dim rspn As FtpWebResponse = GetResponse("MDTM")
        If rspn.StatusCode = FtpStatusCode.FileStatus Then dtFileDate = rspn.LastModified
        CloseResponse(rspn)
        Return dtFileDate
    End Function
    Public Sub Delete(ByVal FileName As String)
        Dim rspn As FtpWebResponse
        rspn = GetResponse("DELE", FileName)
        CloseResponse(rspn)
    End Sub
    Public Sub Delete()
        Dim rspn As FtpWebResponse
        rspn = GetResponse("DELE")
        CloseResponse(rspn)
    End Sub
    Public Sub MakeDirectory(ByVal DirectoryName As String)
        Dim rspn As FtpWebResponse
        rspn = GetResponse("MKD", DirectoryName)
        CloseResponse(rspn)
    End Sub
    ''' <summary>
    ''' GetFileSize is used as a probe. Any exception, including timeouts or login failures, yields
    ''' False, not only a missing file.
    ''' </summary>
    Public Function IsExist(ByVal FileName As String) As Boolean
        Try
            GetFileSize(FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function IsExist() As Boolean
        Try
            GetFileSize()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True whenever the request completes. A failing reply surfaces as an exception from
    ''' GetResponse, not as False.
    ''' </summary>
    Public Function Rename(ByVal FileName As String, ByVal NewFileName As String) As Boolean
        Dim rspn As FtpWebResponse
        rspn = GetResponse("RENAME", FileName, , , NewFileName)
        CloseResponse(rspn)
        Return True
    End Function
    Public Function Rename(ByVal NewFileName As String) As Boolean
        Dim rspn As FtpWebResponse
        rspn = GetResponse("RENAME", , , , NewFileName)
        CloseResponse(rspn)
        Return True
    End Function
    Private Function GetPathString() As String
        Dim rspn As FtpWebResponse
        Dim sPath As String
        Dim intLeft, intRight As Integer

        rspn = GetResponse("PWD")
        ' A PWD reply carries the path between the first and last double quote: '257 "/home/x" is
        ' current' gives /home/x.
        If rspn.StatusCode = FtpStatusCode.PathnameCreated Then
            sPath = rspn.StatusDescription
            intLeft = sPath.IndexOf(""""c)
            intRight = sPath.LastIndexOf(""""c)
            GetPathString = sPath.Substring(intLeft + 1, intRight - intLeft - 1)
        Else
            GetPathString = String.Empty
        End If

        CloseResponse(rspn)
    End Function
    Private Function GetFileItems() As Collections.Generic.List(Of FileSystemItem)
        Dim blnFirstLine As Boolean = True
        Dim lstReturn As New Collections.Generic.List(Of FileSystemItem)
        Dim strLine As String
        Dim rspn As FtpWebResponse = GetResponse("LIST")
        ' Decodes names with the encoding from GetCurrentEncoding; the loop reads until Peek
        ' reports end of stream.
        Using reader As New StreamReader(rspn.GetResponseStream, lanveRix.Common.Common.Methods.GetCurrentEncoding)
            While reader.Peek > -1
                strLine = reader.ReadLine
                If blnFirstLine Then
                    blnFirstLine = False
                    ' A leading summary line ("total n") has two keys and is skipped. A file's own
                    ' listing has none.
                    If strLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Length > 2 Then lstReturn.Add(New FileSystemItem(strLine))
                Else
                    lstReturn.Add(New FileSystemItem(strLine))
                End If
            End While
        End Using
        CloseResponse(rspn)
        Return lstReturn
    End Function
    ''' <summary>
    ''' Each read sends a PWD request over the network.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            Return GetPathString()
        End Get
    End Property
    ''' <summary>
    ''' Each read sends a new LIST request and parses it again; results are not cached.
    ''' </summary>
    Public ReadOnly Property Items() As FileSystemItem()
        Get
            Return GetFileItems().ToArray
        End Get
    End Property
    Private Function GetResponse(ByVal Method As String, Optional ByVal FileName As String = "", Optional ByVal UseBinary As Boolean = True, Optional ByVal stm As Stream = Nothing, Optional ByVal RenameTo As String = "") As FtpWebResponse
        Dim intLen As Integer
        Dim buf() As Byte
        ' FileName is resolved relative to the builder's URI. An empty name targets that URI
        ' itself.
        Dim reqs As FtpWebRequest = DirectCast(FtpWebRequest.Create(New Uri(m_UriBuilder.Uri, FileName)), FtpWebRequest)

        ' Each request opens and closes its own connection, so nothing carries over between calls.
        reqs.KeepAlive = False
        reqs.UseBinary = UseBinary
        reqs.Timeout = IIf(m_Timeout > 0, m_Timeout * 1000, Threading.Timeout.Infinite)
        reqs.Method = Method
        reqs.UsePassive = True
        ' Only rename requests pass a RenameTo value.
        If Not String.IsNullOrEmpty(RenameTo) Then reqs.RenameTo = RenameTo
        If stm IsNot Nothing Then
            ' VB array bounds are inclusive, so the buffer holds 1025 bytes.
            ReDim buf(1024)
            Using stmRequest As Stream = reqs.GetRequestStream
                While True
                    intLen = stm.Read(buf, 0, buf.Length)
                    If intLen = 0 Then Exit While
                    stmRequest.Write(buf, 0, intLen)
                End While
                stmRequest.Close()
            End Using
        End If
        ' FtpWebRequest throws WebException for error replies. Every caller either returns this
        ' response or closes it with CloseResponse.
        GetResponse = DirectCast(reqs.GetResponse, FtpWebResponse)
    End Function
    Private Sub CloseResponse(ByVal rspn As FtpWebResponse)
        rspn.Close()
    End Sub
End Class
End Namespace
