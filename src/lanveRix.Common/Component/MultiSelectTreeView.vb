' Extends a tree view so that holding Ctrl while selecting toggles nodes in and out of a
' selected-node list, and selecting without Ctrl resets that list to the one node. The Ctrl state
' is read with the user32 GetKeyState call at the moment AfterSelect is handled. Selected nodes
' are marked by setting their BackColor and ForeColor, and ClearSelectStyle walks the whole tree
' to undo that marking. m_ndPerSelect keeps the last selected node as the anchor for the range
' selection built in FillSelectedNode.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Collections

Namespace Component
    ''' <summary>
    ''' 支持多选模式的树形控件
    ''' </summary>
    Public Class MultiSelectTreeView
        Inherits TreeView
        ''' <summary>
        ''' Virtual-key codes passed to GetKeyState.
        ''' </summary>
        Private Const VK_CONTROL = 17
        Private Const VK_SHIFT = 16
        Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer
        Private Enum AlterKeyStatus
            None
            Ctrl
            Shift
        End Enum

        ''' <summary>
        ''' Defaults to True; when False, AfterSelect keeps exactly the last selected node in the
        ''' list and changes no colors.
        ''' </summary>
        Private m_MutliSelect As Boolean = True
        ''' <summary>
        ''' 是否支持多选
        ''' </summary>
        Property MutliSelect() As Boolean
            Get
                Return Me.m_MutliSelect
            End Get
            Set(ByVal Value As Boolean)
                Me.m_MutliSelect = Value
            End Set
        End Property

        Private m_SelBackColor As Color = SystemColors.ActiveCaption
        ''' <summary>
        ''' 多选时节点背景颜色
        ''' </summary>
        Property SelectedBackColor() As Color
            Get
                Return Me.m_SelBackColor
            End Get
            Set(ByVal Value As Color)
                Me.m_SelBackColor = Value
            End Set
        End Property

        Private m_SelForeColor As Color = Color.White
        ''' <summary>
        '''  多选时节点前景颜色
        ''' </summary>
        Property SelectedForeColor() As Color
            Get
                Return Me.m_SelForeColor
            End Get
            Set(ByVal Value As Color)
                Me.m_SelForeColor = Value
            End Set
        End Property

        Private m_SelNodes As New ArrayList
        ''' <summary>
        '''  获取所有已选节点数组
        ''' </summary>
        Public ReadOnly Property SelectedNodes() As TreeNode()
            Get
                ' ToArray builds a new array, so callers cannot change the internal list through
                ' the result.
                Return DirectCast(Me.m_SelNodes.ToArray(GetType(TreeNode)), TreeNode())
            End Get
        End Property

        Private m_AlterKeyStatus As AlterKeyStatus
        ''' <summary>
        ''' Anchor node: the node most recently selected while multi-select is on.
        ''' </summary>
        Private m_ndPerSelect As TreeNode

        ''' <summary>
        ''' Builds a range selection between the anchor and nd, but only when an anchor exists,
        ''' differs from nd and has the same parent; otherwise the list becomes just nd. The sibling
        ''' with the lower Index is the start, and NextVisibleNode is followed to the other end, so
        ''' expanded children of siblings in between are included. Example: an anchor at index 5 and
        ''' nd at index 2 add nd, the visible nodes after it, then the anchor.
        ''' </summary>
        Private Sub FillSelectedNode(ByVal nd As TreeNode)
            Me.m_SelNodes.Clear()
            If Not (Me.m_ndPerSelect Is Nothing OrElse Me.m_ndPerSelect Is nd OrElse Not Me.m_ndPerSelect.Parent Is nd.Parent) Then
                ' Resets styling on every root node and its descendants.
                For Each ndRoot As TreeNode In Me.Nodes
                    Me.ClearSelectStyle(ndRoot)
                Next
                If nd.Index > Me.m_ndPerSelect.Index Then
                    Me.m_SelNodes.Add(Me.m_ndPerSelect)
                    Dim ndTemp As TreeNode = Me.m_ndPerSelect.NextVisibleNode
                    Do While Not ndTemp Is Nothing AndAlso Not ndTemp Is nd
                        Me.m_SelNodes.Add(ndTemp)
                        ndTemp = ndTemp.NextVisibleNode
                    Loop
                    Me.m_SelNodes.Add(nd)
                Else
                    Me.m_SelNodes.Add(nd)
                    Dim ndTemp As TreeNode = nd.NextVisibleNode
                    Do While Not ndTemp Is Nothing AndAlso Not ndTemp Is Me.m_ndPerSelect
                        Me.m_SelNodes.Add(ndTemp)
                        ndTemp = ndTemp.NextVisibleNode
                    Loop
                    Me.m_SelNodes.Add(Me.m_ndPerSelect)
                End If
                Dim tnTemp As TreeNode
                ' Only the range nodes receive the selection colors, since the reset above cleared
                ' every other node.
                For Each tnTemp In Me.m_SelNodes
                    tnTemp.BackColor = Me.m_SelBackColor
                    tnTemp.ForeColor = Me.m_SelForeColor
                Next
            Else
                Me.m_SelNodes.Add(nd)
            End If
        End Sub

        ''' <summary>
        ''' Recursive over all descendants; ForeColor is reset to Black rather than to an empty
        ''' color.
        ''' </summary>
        Private Sub ClearSelectStyle(ByVal nd As TreeNode)
            nd.BackColor = Color.Empty
            nd.ForeColor = Color.Black

            Dim ndTemp As TreeNode
            For Each ndTemp In nd.Nodes
                Me.ClearSelectStyle(ndTemp)
            Next
        End Sub

        Private Sub RemoveSelectNode(ByVal nd As TreeNode)
            If Not Me.m_SelNodes.Contains(nd) Then
                Exit Sub
            Else
                Me.m_SelNodes.Remove(nd)
                ' A freshly created TreeNode supplies the default background color.
                nd.BackColor = New TreeNode().BackColor
            End If
        End Sub

        Private Sub AppendSelectedNode(ByVal nd As TreeNode)
            Dim tnTemp As TreeNode
            Dim bRemoved As Boolean = False
            For Each tnTemp In Me.m_SelNodes
                ' The list is changed inside this For Each, so Exit For right after the removal
                ' keeps the loop from advancing over the modified ArrayList, whose enumerator
                ' would throw.
                If nd Is tnTemp Then
                    Me.RemoveSelectNode(nd)
                    bRemoved = True
                    Exit For
                End If
            Next
            ' Re-colors every listed node, not just the one added.
            If Not bRemoved Then
                Me.m_SelNodes.Add(nd)
                For Each tnTemp In Me.m_SelNodes
                    tnTemp.BackColor = Me.m_SelBackColor
                    tnTemp.ForeColor = Me.m_SelForeColor
                Next
            End If

        End Sub

        Private Function GetAlterKeyStatus() As AlterKeyStatus
            ' The high bit of the result is set while the key is held down, and the test treats an
            ' absolute value of 64 or more as pressed, which a toggle state alone (0 or 1) does
            ' not reach. Ctrl is tested first, so Ctrl+Shift reports Ctrl.
            If Math.Abs(GetKeyState(VK_CONTROL)) >= 64 Then
                Return AlterKeyStatus.Ctrl
            End If
            If Math.Abs(GetKeyState(VK_SHIFT)) >= 64 Then
                Return AlterKeyStatus.Shift
            End If
            Return AlterKeyStatus.None
        End Function

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            If Me.m_MutliSelect Then
                If Not Me.SelectedNode Is Nothing Then
                    Dim aks As AlterKeyStatus = Me.GetAlterKeyStatus()
                    ' Only Ctrl changes behavior here; Shift falls into the plain-selection
                    ' branch.
                    If aks = AlterKeyStatus.Ctrl Then
                        Me.AppendSelectedNode(Me.SelectedNode)
                    Else
                        ' A plain selection wipes colors across the whole tree and keeps just the
                        ' new node, which this code does not color.
                        Me.ClearSelectedNodes()
                        Me.m_SelNodes.Add(Me.SelectedNode)
                    End If
                End If
                ' Updated after every selection in multi-select mode, including Ctrl toggles, so
                ' the anchor is always the last node selected.
                Me.m_ndPerSelect = e.Node
            Else
                Me.m_SelNodes.Clear()
                Me.m_SelNodes.Add(e.Node)
            End If
        End Sub

        ''' <summary>
        ''' 清除已选节点集合
        ''' </summary>
        Public Sub ClearSelectedNodes()
            ' Colors are reset on every node in the tree, not only on the listed ones.
            For Each ndRoot As TreeNode In Me.Nodes
                Me.ClearSelectStyle(ndRoot)
            Next
            Me.m_SelNodes.Clear()
        End Sub
    End Class
End Namespace
