' Shows a hex viewer window for the host application. Connect stores the host object and opens the
' form owned by it. After that, each selected-cell change the host raises is passed to the form
' while the form is visible.
Option Strict On

Public Class HexViewer
    Implements iMatrixitorPlugins.IPluginsApp

    Private Const CST_DISPLAYNAME As String = "Binary Hex Viewer (&V) ..."

    ''' <summary>
    ''' WithEvents means the SelectedCellChanged handler below only starts receiving events once
    ''' Connect assigns the host object.
    ''' </summary>
    Private WithEvents m_appObject As iMatrixitorPlugins.IPluginsEnv
    ''' <summary>
    ''' One form instance is created with the plugin, and every Connect shows that same instance.
    ''' </summary>
    Private WithEvents m_frmHexViewer As New frmHexViewer


    Public ReadOnly Property DisplayName() As String Implements iMatrixitorPlugins.IPluginsApp.DisplayName
        Get
            Return CST_DISPLAYNAME
        End Get
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Image Implements iMatrixitorPlugins.IPluginsApp.Icon
        Get
            Return My.Resources.HexViewer
        End Get
    End Property

    Public ReadOnly Property ShortCutKey() As System.Windows.Forms.Keys Implements iMatrixitorPlugins.IPluginsApp.ShortCutKey
        Get
            Return Windows.Forms.Keys.None
        End Get
    End Property

    Public Sub Connect(ByVal applicationObject As iMatrixitorPlugins.IPluginsEnv, ByVal pluginsObject As iMatrixitorPlugins.IPluginsApp, ByVal CustomArgs() As Object) Implements iMatrixitorPlugins.IPluginsApp.Connect
        m_appObject = applicationObject
        ' The host is cast to IWin32Window so that it owns the modeless viewer; the cast throws if
        ' the host lacks that interface.
        m_frmHexViewer.Show(CType(m_appObject, System.Windows.Forms.IWin32Window))
    End Sub


    Public Sub Disconnect() Implements iMatrixitorPlugins.IPluginsApp.Disconnect

    End Sub

    Private Sub m_appObject_SelectedCellChanged(ByVal sender As Object, ByVal e As iMatrixitorPlugins.IPluginsClasses.SelectedCellChangedEventArgs) Handles m_appObject.SelectedCellChanged
        ' Hidden forms skip updates.
        If Me.m_frmHexViewer.Visible Then
            Me.m_frmHexViewer.UpdateValue(e)
        End If
    End Sub
End Class
