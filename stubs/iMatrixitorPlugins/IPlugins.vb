' Stand-in for the matrix editor host's plug-in contract, which can't be had: only what the
' standard plug-ins and their windows use.

''' <summary>A plug-in, listed in the host's Plugins menu and connected when chosen.</summary>
Public Interface IPluginsApp
    ReadOnly Property DisplayName() As String
    ReadOnly Property Icon() As System.Drawing.Image
    ReadOnly Property ShortCutKey() As System.Windows.Forms.Keys
    Sub Connect(ByVal applicationObject As IPluginsEnv, ByVal pluginsObject As IPluginsApp, ByVal CustomArgs() As Object)
    Sub Disconnect()
End Interface

''' <summary>The host, as the plug-ins see it; the host's window implements it.</summary>
Public Interface IPluginsEnv
    Event SelectedCellChanged(ByVal sender As Object, ByVal e As IPluginsClasses.SelectedCellChangedEventArgs)
    ''' <summary>The open matrix.</summary>
    ReadOnly Property Matrix() As System.Data.DataTable
End Interface

Namespace IPluginsClasses
    Public Class SelectedCellChangedEventArgs
        Inherits EventArgs

        Private m_Value As String

        ''' <summary>The selected cell's text.</summary>
        Public ReadOnly Property Value() As String
            Get
                Return m_Value
            End Get
        End Property

        Public Sub New(ByVal Value As String)
            m_Value = Value
        End Sub
    End Class
End Namespace
