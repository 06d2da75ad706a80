Imports iMatrixitorHost

''' <summary>
''' Each plug-in is connected the way the host does it, through its Plugins menu, with the host's
''' form as the environment.
''' </summary>
Public Class PluginsTests
    Inherits TempFiles

    ''' <summary>
    ''' A two-column matrix, Name then Value, shown and pumped so the grid is bound before cells are
    ''' selected; the caller disposes it.
    ''' </summary>
    Private Shared Function Host(ParamArray rows()() As String) As HostForm
        Dim table As New DataTable()
        table.Columns.Add("Name")
        table.Columns.Add("Value")
        For Each row As String() In rows
            table.Rows.Add(row)
        Next
        Dim form As New HostForm(table)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Sub Connect(host As HostForm, name As String)
        ' Finds the item by the start of its text, so the name must match exactly one plug-in, and
        ' clicks it as a user would, which connects the plug-in.
        host.PluginsMenu.DropDownItems.Cast(Of ToolStripItem).Single(Function(i) i.Text.StartsWith(name)).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub SelectCell(host As HostForm, column As Integer, row As Integer)
        host.Grid.CurrentCell = host.Grid(column, row)
        Application.DoEvents()
    End Sub

    Private Shared Function Shown(host As HostForm) As Form
        ' Plug-in windows are expected to be owned by the host, and exactly one to be open.
        Return host.OwnedForms.Single()
    End Function

    <Fact>
    Public Sub HostListsThreePluginsWithIcons()
        Using form As HostForm = Host()
            Dim items = form.PluginsMenu.DropDownItems.Cast(Of ToolStripItem).ToList()
            ' Sorted because the menu follows the order the assembly exports its types in.
            Assert.Equal({"Binary Hex Viewer (&V) ...", "Define File Generator (&G) ...", "Document Explorer (&E) ..."}, items.Select(Function(i) i.Text).OrderBy(Function(t) t))
            Assert.All(items, Sub(i) Assert.NotNull(i.Image))
        End Using
    End Sub

    <Fact>
    Public Sub HexViewerShowsTheSelectedCellWhileOpen()
        Using form As HostForm = Host({"A", "AB"}, {"B", "0123456789ABCDEF" & vbTab}, {"C", "CD"})
            Connect(form, "Binary Hex Viewer")
            Dim viewer As Form = Shown(form)
            Dim dump As TextBox = viewer.Controls.OfType(Of TextBox).Single()
            SelectCell(form, 1, 0)
            ' AB fills two of sixteen slots; each empty slot is three spaces, then one space comes
            ' before the characters.
            Assert.Equal("00000000  41 42 " & Space(14 * 3) & " AB", dump.Lines(0))
            SelectCell(form, 1, 1)
            Assert.Equal("00000000  30 31 32 33 34 35 36 37 38 39 41 42 43 44 45 46  0123456789ABCDEF", dump.Lines(0))
            ' Seventeen bytes need a second row at offset 10 hex; the tab is shown as 09 and as a
            ' dot.
            Assert.Equal("00000010  09 " & Space(15 * 3) & " .", dump.Lines(1))
            viewer.Close()
            Assert.False(viewer.Visible)
            ' While hidden the viewer is not updated, so the dump still shows the previous cell;
            ' connecting again shows the same window and updates resume.
            SelectCell(form, 1, 2)
            Assert.StartsWith("00000000  30 31", dump.Text)
            Connect(form, "Binary Hex Viewer")
            Assert.True(viewer.Visible)
            SelectCell(form, 0, 2)
            Assert.StartsWith("00000000  43 ", dump.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentExplorerShowsTheNamedFile()
        Dim doc As String = Write("doc.txt", "first line" & vbLf & "second line" & vbLf)
        Using form As HostForm = Host({"doc", doc}, {"none", Path.Combine(Folder, "none.txt")})
            Connect(form, "Document Explorer")
            Dim box As RichTextBox = Shown(form).Controls.OfType(Of RichTextBox).Single()
            SelectCell(form, 1, 0)
            Assert.Equal({"first line", "second line", ""}, box.Lines)
            SelectCell(form, 1, 1)
            ' A path to a missing file leaves the box empty.
            Assert.Equal("", box.Text)
        End Using
    End Sub

    ''' <summary>Connects the modal dialog and reads its text while it is open, then closes it.</summary>
    Private Shared Function DefineFileText(host As HostForm) As String
        Dim text As String = Nothing
        ' ShowDialog blocks the click until the dialog closes, so this timer, whose ticks still
        ' arrive through the dialog's message loop, reads the text and closes it; if no modal form
        ' ever appears, Connect never returns.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                                   If dialog IsNot Nothing Then
                                       timer.Stop()
                                       text = dialog.Controls.OfType(Of TextBox).Single().Text
                                       dialog.Close()
                                   End If
                               End Sub
        timer.Start()
        Connect(host, "Define File Generator")
        timer.Dispose()
        Return text
    End Function

    <Fact>
    Public Sub DefineFileBuilderMakesDefinesOfNamedRows()
        Using form As HostForm = Host({"MAX", "10"}, {"", "20"}, {"MIN", "1"})
            Dim nl As String = Environment.NewLine
            Assert.Equal("#define MAX 10" & nl & "#define MIN 1" & nl, DefineFileText(form))
            ' Changing the matrix after the first dialog shows that each Connect builds the text
            ' afresh, now including the row whose name was empty.
            form.Matrix.Rows(1)(0) = "MID"
            Assert.Equal("#define MAX 10" & nl & "#define MID 20" & nl & "#define MIN 1" & nl, DefineFileText(form))
        End Using
    End Sub
End Class
