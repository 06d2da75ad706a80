' Gives the host a plugin that opens a dialog: the host reads its display text, icon and shortcut,
' then calls Connect, which sets up the form with this plugin and the host environment and shows
' it modally.
Imports lanveRix.iMatrixitor.iMatrixitorPlugins
Public Class DefineFileBuilder
    Implements IPluginsApp
    ''' <summary>
    ''' In Windows Forms menu text, the ampersand makes G the access key.
    ''' </summary>
    Private Const CST_DISPLAYNAME As String = "Define File Generator (&G) ..."
    ''' <summary>
    ''' Created with the plugin and kept between Connect calls.
    ''' </summary>
    Private WithEvents m_frmMain As New frmDefineFileBuilder

    Public ReadOnly Property DisplayName() As String Implements IPluginsApp.DisplayName
        Get
            Return CST_DISPLAYNAME
        End Get
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Image Implements IPluginsApp.Icon
        Get
            Return My.Resources.DefineFileBuilder
        End Get
    End Property

    Public ReadOnly Property ShortCutKey() As System.Windows.Forms.Keys Implements IPluginsApp.ShortCutKey
        Get
            ' No shortcut key is assigned.
            Return Keys.None
        End Get
    End Property
    Public Sub Connect(ByVal applicationObject As lanveRix.iMatrixitor.iMatrixitorPlugins.IPluginsEnv, _
                      ByVal pluginsObject As lanveRix.iMatrixitor.iMatrixitorPlugins.IPluginsApp, _
                      ByVal CustomArgs() As Object) Implements IPluginsApp.Connect

        ' Recreates the form if the field was cleared, so Connect never works on Nothing.
        If (m_frmMain Is Nothing) Then
            m_frmMain = New frmDefineFileBuilder
        End If
        m_frmMain.Initialize(Me, applicationObject)
        ' Initialize runs first so the form has both objects before it shows; ShowDialog blocks
        ' until the form closes.
        m_frmMain.ShowDialog(applicationObject)
    End Sub

    ''' <summary>
    ''' Nothing is released; the form stays for later Connect calls.
    ''' </summary>
    Public Sub Disconnect() Implements IPluginsApp.Disconnect
    End Sub
End Class
