Imports lanveRix.iMatrixitor.iMatrixitorPlugins

''' <summary>
''' Builds a C define file from the open matrix: a row's first cell is the name, its second the
''' value. Shown as a modal dialog; the text can be saved to a file.
''' </summary>
Public Class frmDefineFileBuilder
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtDefines As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.txtDefines = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.txtDefines.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.txtDefines.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9.0!)
        Me.txtDefines.Location = New System.Drawing.Point(12, 12)
        Me.txtDefines.Multiline = True
        Me.txtDefines.ReadOnly = True
        Me.txtDefines.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDefines.Size = New System.Drawing.Size(476, 307)
        Me.txtDefines.WordWrap = False
        Me.btnSave.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.btnSave.Location = New System.Drawing.Point(332, 330)
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.Text = "Save..."
        Me.btnClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(413, 330)
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.Text = "Close"
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(500, 365)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtDefines, Me.btnSave, Me.btnClose})
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Builds the text afresh from the matrix; rows with an empty name are left out.
    ''' </summary>
    Public Sub Initialize(ByVal plugin As DefineFileBuilder, ByVal env As IPluginsEnv)
        ' Convert.ToString turns a DBNull cell into an empty string, so a row with a null first
        ' cell is skipped like an empty name; rows (MAX, 10) and ("", 20) give the single line
        ' #define MAX 10.
        Dim defines As New System.Text.StringBuilder
        For Each row As DataRow In env.Matrix.Rows
            Dim name As String = Convert.ToString(row(0))
            ' The matrix needs a second column, since row(1) is read for every named row.
            If name.Length > 0 Then defines.Append("#define ").Append(name).Append(" ").Append(Convert.ToString(row(1))).AppendLine()
        Next
        Me.Text = plugin.DisplayName
        Me.txtDefines.Text = defines.ToString()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        Using dlg As New System.Windows.Forms.SaveFileDialog()
            dlg.Filter = "C header (*.h)|*.h|All files (*.*)|*.*"
            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                ' Writes exactly the shown text, replacing any file already there; Close needs no
                ' handler because its DialogResult ends the modal dialog.
                System.IO.File.WriteAllText(dlg.FileName, Me.txtDefines.Text)
            End If
        End Using
    End Sub
End Class
