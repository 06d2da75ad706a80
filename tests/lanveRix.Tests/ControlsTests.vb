Imports System.Text
Imports lanveRix.Common.Component

''' <summary>
''' Helpers for tests that need real windows and keys.
''' </summary>
Public Module Shown
    ''' <summary>Puts the control on a shown form, so that it has a handle.</summary>
    Public Function OnForm(Of T As Control)(control As T) As T
        Dim form As New Form
        form.Controls.Add(control)
        form.Show()
        Application.DoEvents()
        Return control
    End Function

    ''' <summary>
    ''' Waits for xdotool to exit, so the key event has reached the X display before the test goes
    ''' on.
    ''' </summary>
    Public Sub Xdotool(args As String)
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub
End Module

Public Class AboutDialogTests
    <Fact>
    Public Sub InitializeFillsProductDataAndAssemblies()
        ' Expects the product list to hold lanveRixCommon but neither this test assembly nor
        ' mscorlib, sorted in current culture, and a © after the company name.
        Dim info As New ApplicationServices.AssemblyInfo(GetType(AboutDialogTests).Assembly)
        Using dialog As New AboutDialog
            dialog.Initialize(info, {"mscorlib"})
            dialog.Show()
            Application.DoEvents()
            Assert.Equal(info.CompanyName & "©", dialog.Company)
            Assert.Equal(info.Title, dialog.Title)
            Assert.Equal(info.Version.ToString(), dialog.Version)
            Assert.NotNull(DirectCast(dialog.Controls.Find("pnlHeader", True)(0), Panel).BackgroundImage)
            Dim names = DirectCast(dialog.Controls.Find("lvProducts", True)(0), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
            Assert.Contains("lanveRixCommon", names)
            Assert.DoesNotContain("lanveRix.Tests", names)
            Assert.DoesNotContain("mscorlib", names)
            Assert.Equal(names.OrderBy(Function(n) n, StringComparer.CurrentCulture), names)
        End Using
    End Sub
End Class

Public Class ColorPickerTests
    <Fact>
    Public Sub SelectsListedAndCustomColours()
        Dim picker = OnForm(New ColorPicker)
        Dim raised As New List(Of Color)
        AddHandler picker.SelectedColorChanged, Sub(s, e) raised.Add(e.Color)
        Assert.Equal(16, picker.Items.Count)
        picker.SelectedColor = Color.FromArgb(255, 0, 0)
        ' Color.Red does not equal an ARGB-built red, since Color equality compares names too, so
        ' this expects the picker to return the listed named colour, while the event below carries
        ' the value as assigned.
        Assert.Equal(Color.Red, picker.SelectedColor)
        Assert.Equal(10, picker.SelectedIndex)
        Assert.Contains(Color.FromArgb(255, 0, 0), raised)
        picker.SelectedColor = Color.FromArgb(1, 2, 3)
        picker.SelectedColor = Color.FromArgb(4, 5, 6)
        ' Two custom colours give one extra item, not two: the custom slot is reused for the
        ' latest.
        Assert.Equal(17, picker.Items.Count)
        Assert.Equal(ColorPicker.ColorItem.ColorItemKind.Custom, DirectCast(picker.SelectedItem, ColorPicker.ColorItem).Kind)
        Assert.Equal(Color.FromArgb(4, 5, 6), picker.SelectedColor)
        raised.Clear()
        picker.SelectedColor = Color.Empty
        Assert.Equal(Color.FromArgb(4, 5, 6), picker.SelectedColor)
        Assert.Empty(raised)
    End Sub

    <Fact>
    Public Sub DefaultItemAndManualKind()
        Dim picker = OnForm(New ColorPicker)
        picker.EnbaledDefault = True
        picker.DefaultColor = Color.Orange
        picker.PickerKind = ColorPicker.ColorCollectionKind.VStudio
        ' The Default item comes first and adds one to the sixteen colours of the VStudio set.
        Assert.Equal(17, picker.Items.Count)
        Assert.Equal("Default", picker.Items(0).ToString())
        picker.PickerKind = ColorPicker.ColorCollectionKind.Manual
        ' The Manual kind starts empty even with the default item enabled.
        Assert.Empty(picker.Items)
        picker.AddColor(Color.Orange)
        picker.SelectedColor = Color.Orange
        Assert.Equal("Orange", picker.Text)
    End Sub
End Class

Public Class MultiSelectTreeViewTests
    Private Function Tree(multi As Boolean) As MultiSelectTreeView
        ' Builds a root with children a, b and c, expanded so the child nodes are laid out.
        Dim view = OnForm(New MultiSelectTreeView With {.MutliSelect = multi})
        view.Nodes.Add("root").Nodes.AddRange({New TreeNode("a"), New TreeNode("b"), New TreeNode("c")})
        view.ExpandAll()
        Application.DoEvents()
        Return view
    End Function

    ''' <summary>Runs act while Ctrl is held down.</summary>
    Private Shared Sub WithCtrl(act As Action)
        ' Presses the real key, and the Finally releases it even when an assertion fails, so later
        ' tests start with Ctrl up.
        Xdotool("keydown ctrl")
        Try
            act()
        Finally
            Xdotool("keyup ctrl")
        End Try
    End Sub

    <Fact>
    Public Sub CtrlAddsAndRemovesNodes()
        Dim view = Tree(True)
        Dim nodes = view.Nodes(0).Nodes
        ' Without Ctrl each selection replaces the last; with Ctrl a node is appended in click
        ' order and selecting an already selected one removes it.
        view.SelectedNode = nodes(0)
        view.SelectedNode = nodes(1)
        Assert.Equal({nodes(1)}, view.SelectedNodes)
        WithCtrl(Sub()
                     view.SelectedNode = nodes(2)
                     view.SelectedNode = nodes(0)
                     Assert.Equal({nodes(1), nodes(2), nodes(0)}, view.SelectedNodes)
                     view.SelectedNode = nodes(2)
                     Assert.Equal({nodes(1), nodes(0)}, view.SelectedNodes)
                 End Sub)
        view.ClearSelectedNodes()
        Assert.Empty(view.SelectedNodes)
    End Sub

    <Fact>
    Public Sub ClearingResetsStylesUnderEveryRoot()
        ' Clearing a view with no selection must not throw.
        OnForm(New MultiSelectTreeView).ClearSelectedNodes()
        Dim view = Tree(True)
        Dim other = view.Nodes.Add("other").Nodes.Add("d")
        view.ExpandAll()
        ' Both a plain selection elsewhere and ClearSelectedNodes must reset the highlight of a
        ' node under the second root.
        For Each clear As Action In {Sub() view.SelectedNode = view.Nodes(0).Nodes(0), Sub() view.ClearSelectedNodes()}
            WithCtrl(Sub() view.SelectedNode = other)
            Assert.Equal(view.SelectedBackColor, other.BackColor)
            clear()
            Assert.Equal(Color.Empty, other.BackColor)
        Next
    End Sub

    <Fact>
    Public Sub SingleSelectHoldsTheLastNode()
        Dim view = Tree(False)
        Dim nodes = view.Nodes(0).Nodes
        ' With multi-select off, Ctrl is ignored and only the last node stays selected.
        WithCtrl(Sub()
                     view.SelectedNode = nodes(0)
                     view.SelectedNode = nodes(1)
                 End Sub)
        Assert.Equal({nodes(1)}, view.SelectedNodes)
    End Sub
End Class

Public Class RichTextBoxPlusTests
    Inherits TempFiles

    <Fact>
    Public Sub LoadShowsLinesThroughBeforeLineAdd()
        Dim box = OnForm(New RichTextBoxPlus)
        ' Each line passes through BeforeLineAdd: drop is cancelled, red is coloured, and the
        ' trailing newline leaves a final empty line.
        AddHandler box.BeforeLineAdd, Sub(s, e)
                                          If e.Text = "drop" Then e.Cancel = True
                                          If e.Text = "red" Then e.Color = Color.Red
                                      End Sub
        Dim p As String = Write("lines.txt", "first" & vbLf & "drop" & vbLf & "red" & vbLf)
        box.Load(p)
        Assert.Equal(p, box.FileName)
        Assert.Equal({"first", "red", ""}, box.Lines)
        box.Select(box.Text.IndexOf("red"), 0)
        Assert.Equal(Color.Red, box.SelectionColor)
        ' The cursor sits on the second shown line, so this count starts at one.
        Assert.Equal(2, box.CurrentCursorLine)
        box.Clear()
        Assert.Equal("", box.Text)
        Assert.Equal("", box.FileName)
    End Sub

    <Fact>
    Public Sub EncodingMenuReloadsTheFile()
        Dim box = OnForm(New RichTextBoxPlus)
        ' The last byte is outside ASCII, so the first line matches only once the file is reread
        ' with code page 1252 from the context menu, which then checks that item alone.
        box.Load(Write("w.txt", New Byte() {&H63, &H61, &H66, &HE9}))
        Dim items = box.ContextMenu.MenuItems.Cast(Of MenuItem).ToList()
        Dim western = items.Single(Function(i) i.Text = Encoding.GetEncoding(1252).EncodingName)
        western.PerformClick()
        Assert.Equal("café", box.Lines(0))
        Assert.Equal({western}, items.Where(Function(i) i.Checked))
    End Sub

    <Fact>
    Public Sub MissingFileLeavesItEmpty()
        Dim box = OnForm(New RichTextBoxPlus)
        ' A missing file gives no exception, only empty text and name.
        box.Load(Path.Combine(Folder, "missing.txt"))
        Assert.Equal("", box.Text)
        Assert.Equal("", box.FileName)
    End Sub
End Class
