Imports lanveRix.iMatrixitor.iMatrixitorPlugins.IPluginsClasses

''' <summary>
''' Shows the document that the selected cell names. Closing it only hides it, so that the next
''' Connect shows it again.
''' </summary>
Public Class frmDocExplorer
    Inherits System.Windows.Forms.Form

    Friend WithEvents rtbDocument As lanveRix.Common.Component.RichTextBoxPlus

    Public Sub New(ByVal plugin As DocumentExplorer)
        Me.rtbDocument = New lanveRix.Common.Component.RichTextBoxPlus()
        Me.rtbDocument.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.rtbDocument)
        Me.Text = plugin.DisplayName
    End Sub

    ''' <summary>
    ''' Load leaves the box empty when the value names no file.
    ''' </summary>
    Public Sub Renew(ByVal e As SelectedCellChangedEventArgs)
        Me.rtbDocument.Load(e.Value)
    End Sub

    Private Sub frmDocExplorer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
