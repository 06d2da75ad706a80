Namespace Common
    Public Class Methods
        ''' <summary>
        ''' The system's current (ANSI) text encoding.
        ''' </summary>
        Public Shared Function GetCurrentEncoding() As System.Text.Encoding
            Return System.Text.Encoding.Default
        End Function
    End Class
End Namespace
