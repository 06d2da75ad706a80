' Stand-in for the matrix editor host program, which can't be had. It does the host's part and no
' more: shows a matrix read from a tab-separated text file, lists the plug-ins of the assembly
' beside it in a Plugins menu, raises SelectedCellChanged as the grid's current cell changes and
' owns the plug-ins' windows.
Imports System.IO
Imports lanveRix.iMatrixitor.iMatrixitorPlugins

Public Class HostForm
    Inherits Form
    Implements IPluginsEnv

    Public Const PluginsAssembly As String = "lanveRixiMatrixitorPluginsStanda.dll"

    Public Event SelectedCellChanged(ByVal sender As Object, ByVal e As IPluginsClasses.SelectedCellChangedEventArgs) Implements IPluginsEnv.SelectedCellChanged

    Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill}
    Public ReadOnly PluginsMenu As New ToolStripMenuItem("&Plugins")
    Private ReadOnly m_Matrix As DataTable
    Private ReadOnly m_Plugins As New List(Of IPluginsApp)

    Public ReadOnly Property Matrix() As DataTable Implements IPluginsEnv.Matrix
        Get
            Return m_Matrix
        End Get
    End Property

    Public Sub New(ByVal matrix As DataTable)
        m_Matrix = matrix
        Grid.DataSource = matrix
        AddHandler Grid.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
        Dim menu As New MenuStrip()
        menu.Items.Add(PluginsMenu)
        Controls.Add(Grid)
        Controls.Add(menu)
        MainMenuStrip = menu
        ClientSize = New Size(640, 400)
        Text = "Matrix"

        Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PluginsAssembly))
        For Each t As Type In asm.GetExportedTypes()
            If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IPluginsApp).IsAssignableFrom(t) Then
                Dim plugin As IPluginsApp = CType(Activator.CreateInstance(t), IPluginsApp)
                Dim item As New ToolStripMenuItem(plugin.DisplayName, plugin.Icon, Sub() plugin.Connect(Me, plugin, Nothing))
                If plugin.ShortCutKey <> Keys.None Then item.ShortcutKeys = plugin.ShortCutKey
                PluginsMenu.DropDownItems.Add(item)
                m_Plugins.Add(plugin)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a tab-separated text file whose first line holds the column names.
    ''' </summary>
    Public Shared Function ReadMatrix(ByVal fileName As String) As DataTable
        Dim table As New DataTable()
        Dim lines() As String = File.ReadAllLines(fileName)
        For Each name As String In lines(0).Split(ControlChars.Tab)
            table.Columns.Add(name)
        Next
        For Each line As String In lines.Skip(1)
            table.Rows.Add(line.Split(ControlChars.Tab).Take(table.Columns.Count).ToArray())
        Next
        Return table
    End Function

    Private Sub Grid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Grid.CurrentCell IsNot Nothing Then
            RaiseEvent SelectedCellChanged(Me, New IPluginsClasses.SelectedCellChangedEventArgs(Convert.ToString(Grid.CurrentCell.Value)))
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        For Each plugin As IPluginsApp In m_Plugins
            plugin.Disconnect()
        Next
        MyBase.OnFormClosed(e)
    End Sub
End Class

Public Module Program
    Public Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: mono iMatrixitorHost.exe MATRIX_FILE (tab-separated, first line: column names)")
            Return
        End If
        Application.Run(New HostForm(HostForm.ReadMatrix(args(0))))
    End Sub
End Module
