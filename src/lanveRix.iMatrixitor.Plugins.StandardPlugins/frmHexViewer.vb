''' <summary>
''' Shows the selected cell's value as a hex dump in the current encoding. Closing it only hides
''' it, so that the next Connect shows it again.
''' </summary>
Public Class frmHexViewer
    Inherits System.Windows.Forms.Form

    Private Const CST_BYTES_PER_ROW As Integer = 16
    Friend WithEvents txtHex As System.Windows.Forms.TextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.txtHex = New System.Windows.Forms.TextBox()
        Me.txtHex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtHex.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9.0!)
        Me.txtHex.Multiline = True
        Me.txtHex.ReadOnly = True
        Me.txtHex.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtHex.WordWrap = False
        Me.ClientSize = New System.Drawing.Size(600, 200)
        Me.Controls.Add(Me.txtHex)
        Me.Text = "Binary Hex Viewer"
    End Sub

    ''' <summary>
    ''' One row per sixteen bytes: the offset, the bytes in hex, then the bytes as characters with
    ''' a dot for a non-printable one.
    ''' </summary>
    Public Sub UpdateValue(ByVal e As iMatrixitorPlugins.IPluginsClasses.SelectedCellChangedEventArgs)
        Dim bytes() As Byte = lanveRix.Common.Common.Methods.GetCurrentEncoding().GetBytes(If(e.Value, String.Empty))
        Dim dump As New System.Text.StringBuilder
        For offset As Integer = 0 To bytes.Length - 1 Step CST_BYTES_PER_ROW
            Dim chars As New System.Text.StringBuilder
            dump.Append(offset.ToString("X8")).Append("  ")
            For i As Integer = offset To offset + CST_BYTES_PER_ROW - 1
                If i < bytes.Length Then
                    dump.Append(bytes(i).ToString("X2")).Append(" ")
                    chars.Append(If(bytes(i) >= 32 AndAlso bytes(i) < 127, ChrW(bytes(i)), "."c))
                Else
                    dump.Append("   ")
                End If
            Next
            dump.Append(" ").Append(chars.ToString()).AppendLine()
        Next
        Me.txtHex.Text = dump.ToString()
    End Sub

    Private Sub frmHexViewer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
