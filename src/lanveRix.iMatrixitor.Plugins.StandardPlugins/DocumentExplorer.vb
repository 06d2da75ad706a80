' Plugin that shows a document explorer form and keeps it in step with the host's selected cell.
' The form is built in the constructor, and Connect stores the host and shows it. After that, each
' SelectedCellChanged event from the host is passed to the form's Renew.
Imports lanveRix.iMatrixitor.iMatrixitorPlugins.IPluginsClasses
Imports lanveRix.iMatrixitor.iMatrixitorPlugins

Public Class DocumentExplorer
    Implements IPluginsApp

    ''' <summary>
    ''' In Windows Forms menu text the ampersand marks E as the access key.
    ''' </summary>
    Private Const CST_DISPLAYNAME As String = "Document Explorer (&E) ..."

    Private WithEvents m_appObject As IPluginsEnv
    Private WithEvents m_frmDocExplorer As frmDocExplorer


    Public Sub Connect(ByVal applicationObject As iMatrixitorPlugins.IPluginsEnv, ByVal pluginsObject As iMatrixitorPlugins.IPluginsApp, ByVal CustomArgs() As Object) Implements iMatrixitorPlugins.IPluginsApp.Connect
        ' Assigning the WithEvents field attaches the SelectedCellChanged handler, so no events
        ' reach the form before this line.
        m_appObject = applicationObject
        m_frmDocExplorer.Show(m_appObject)
    End Sub

    Public Sub Disconnect() Implements iMatrixitorPlugins.IPluginsApp.Disconnect

    End Sub

    Public ReadOnly Property DisplayName() As String Implements iMatrixitorPlugins.IPluginsApp.DisplayName
        Get
            Return CST_DISPLAYNAME
        End Get
    End Property


    Public ReadOnly Property Icon() As System.Drawing.Image Implements iMatrixitorPlugins.IPluginsApp.Icon
        Get
            Return My.Resources.DocumentExplorer
        End Get
    End Property

    Public ReadOnly Property ShortCutKey() As System.Windows.Forms.Keys Implements iMatrixitorPlugins.IPluginsApp.ShortCutKey
        Get
            Return Windows.Forms.Keys.None
        End Get
    End Property

    Public Sub New()
        ' The form is created once here, so every Connect shows this same instance.
        m_frmDocExplorer = New frmDocExplorer(Me)
    End Sub

    Private Sub m_appObject_SelectedCellChanged(ByVal sender As Object, ByVal e As SelectedCellChangedEventArgs) Handles m_appObject.SelectedCellChanged
        m_frmDocExplorer.Renew(e)
    End Sub


End Class
