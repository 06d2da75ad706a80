Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Utility
Public Class Serializer
    ''' <summary>
    ''' Raised by Serialize when the target file exists and overwriting was not allowed.
    ''' </summary>
    Public Class FileExistException
        Inherits Exception

        Private m_fileName As String

        Public ReadOnly Property FileName() As String
            Get
                Return m_fileName
            End Get
        End Property

        Public Sub New(ByVal FileName As String)
            MyBase.New(FileName & " is existed.")

            m_fileName = FileName
        End Sub
    End Class
    Public Class CannotSerializeException
        Inherits Exception

        Private m_innerObj As Object

        ''' <summary>
        ''' Reads the type from the stored object each time.
        ''' </summary>
        Public ReadOnly Property [Type]() As Type
            Get
                Return m_innerObj.GetType
            End Get
        End Property
        Public ReadOnly Property [Object]() As Object
            Get
                Return m_innerObj
            End Get
        End Property

        Public Sub New(ByVal obj As Object)
            MyBase.New(obj.GetType.FullName & " cannot be serialize.")

            m_innerObj = obj
        End Sub
    End Class

    ''' <summary>
    ''' Checks run in order: null target, existing file, then the type's Serializable mark. The file
    ''' is created only after all three pass.
    ''' </summary>
    Public Shared Sub Serialize(ByVal Target As Object, ByVal FileName As String, ByVal Overwrite As Boolean)
        If Target Is Nothing Then Throw New NullReferenceException()
        If File.Exists(FileName) AndAlso Not Overwrite Then Throw New FileExistException(FileName)

        ' IsSerializable looks only at the object's own type. A member of a type without the mark
        ' can still make BinaryFormatter throw while writing.
        If Target.GetType.IsSerializable Then
            Dim fmt As IFormatter = New BinaryFormatter
            ' FileMode.Create truncates an existing file when Overwrite is True. FileShare.None
            ' keeps others out until the write ends.
            Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.None)
                fmt.Serialize(fs, Target)
            End Using
        Else
            Throw New CannotSerializeException(Target)
        End If
    End Sub
    ''' <summary>
    ''' Returns Object, so callers must cast to the type that was written. A missing file throws
    ''' FileNotFoundException rather than returning Nothing.
    ''' </summary>
    Public Shared Function Deserialize(ByVal FileName As String) As Object
        Dim objReturn As Object = Nothing

        If File.Exists(FileName) Then
            Dim fmt As IFormatter = New BinaryFormatter
            ' FileShare.Read lets other readers open the file at the same time.
            Using fs As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                objReturn = fmt.Deserialize(fs)
            End Using
        Else
            Throw New FileNotFoundException(FileName & " is not found.", FileName)
        End If

        Deserialize = objReturn
    End Function
End Class
End Namespace
