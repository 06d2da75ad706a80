' Reads a whole text file, either as one string or as an array of lines. It decodes the file with
' an encoding chosen at construction: the shared current encoding, an explicit Encoding, or one
' looked up by code page. Each property reopens the file with read sharing on every access. Read
' errors are either rethrown or swallowed, depending on the flag passed to the constructor.
Imports System.IO
Imports System.Text

Namespace Utility
    Public Class FileReader
        Private m_FileName As String
        ''' <summary>
        ''' When True, read errors from Comment and Comments are rethrown; otherwise those
        ''' properties return whatever was read so far.
        ''' </summary>
        Private m_throwEx As Boolean
        Private m_encCurrent As System.Text.Encoding

        Public ReadOnly Property CurrentEncoding() As System.Text.Encoding
            Get
                Return m_encCurrent
            End Get
        End Property

        Public ReadOnly Property Comment() As String
            Get
                Dim strComm As String = String.Empty
                Try
                    Using fs As New FileStream(m_FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                        ' A Nothing encoding falls back to UTF-8.
                        Using sr As New StreamReader(fs, If(m_encCurrent, System.Text.Encoding.UTF8))
                            strComm = sr.ReadToEnd
                        End Using
                    End Using
                Catch ex As Exception
                    ' With throwing disabled, a failed read returns an empty string.
                    If m_throwEx Then Throw ex
                End Try
                Return strComm
            End Get
        End Property

        Public ReadOnly Property Comments() As String()
            Get
                Dim buffer As New List(Of String)
                Try
                    Using fs As New FileStream(m_FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                        Using sr As New StreamReader(fs, If(m_encCurrent, System.Text.Encoding.UTF8))
                            ' Peek returns -1 at end of stream, so an empty file yields an empty
                            ' array.
                            Do While sr.Peek > -1
                                buffer.Add(sr.ReadLine())
                            Loop

                        End Using
                    End Using
                Catch ex As Exception
                    ' Lines read before a swallowed failure are still returned.
                    If m_throwEx Then Throw ex
                End Try
                Return buffer.ToArray
            End Get
        End Property

        Private Function GetEncuding(ByVal CodePage As Integer) As System.Text.Encoding
            Return System.Text.Encoding.GetEncoding(CodePage)
        End Function

        Public Sub New(ByVal strFileName As String, ByVal throwException As Boolean)
            m_FileName = strFileName
            m_throwEx = throwException
            ' The encoding comes from a shared helper rather than from the file's contents.
            m_encCurrent = Global.lanveRix.Common.Common.Methods.GetCurrentEncoding()
        End Sub

        Public Sub New(ByVal strFileName As String, ByVal Encoding As System.Text.Encoding, ByVal throwException As Boolean)
            m_FileName = strFileName
            m_throwEx = throwException
            m_encCurrent = Encoding
        End Sub

        Public Sub New(ByVal strFileName As String, ByVal CodePage As Integer, ByVal throwException As Boolean)
            m_FileName = strFileName
            m_throwEx = throwException
            ' An unknown code page throws from here regardless of throwException, since the
            ' constructor has no handler.
            m_encCurrent = GetEncuding(CodePage)
        End Sub

    End Class
End Namespace
