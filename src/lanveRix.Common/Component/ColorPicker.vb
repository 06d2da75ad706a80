' Owner-draws a combo box whose items are ColorItem entries, each painted as a bordered swatch
' followed by its label. PickerKind chooses the item set: every static Color property, a fixed
' list of sixteen colors, or an empty list filled through AddColor. Any of these lists can begin
' with a Default entry. Setting SelectedColor either selects a matching item or creates and then
' reuses a single Custom entry, and both that path and user selection raise SelectedColorChanged.
' EnbaledDefault and DefaultColor are read only when the list is rebuilt, so they must be set
' before PickerKind is assigned.
Imports System.Drawing
Imports System.ComponentModel

Namespace Component
	''' <summary>
	''' 颜色拾取器
    ''' </summary>
	Public Class ColorPicker
		Inherits System.Windows.Forms.ComboBox

#Region " 定义颜色项 " '定义颜色项
		''' <summary>
		''' Wraps one list entry: the color to paint plus its kind, which decides the label drawn
		''' beside the swatch.
		''' </summary>
		Public Class ColorItem
			Public Enum ColorItemKind As Integer
				Normal = 0
				[Default] = 1
				Custom = 2
			End Enum

			Private m_Color As Color
			Private m_Kind As ColorItemKind

			Public Property Color() As Color
				Get
					Return m_Color
				End Get
				Set(ByVal Value As Color)
					Me.m_Color = Value
				End Set
			End Property

			Public ReadOnly Property Kind() As ColorItemKind
				Get
					Return Me.m_Kind
				End Get
			End Property

			Public Sub New(ByVal color As Color, ByVal kind As ColorItemKind)
				m_Color = color
				m_Kind = kind
			End Sub

			Public Overrides Function ToString() As String
				' Normal items show Color.Name, which is the known-color name for named colors and
				' a hex ARGB string otherwise. Default and Custom items show the enum name, so a
				' Custom item reads "Custom" whatever color it holds.
				Return IIf(Me.m_Kind = ColorItemKind.Normal, Me.m_Color.Name, Me.m_Kind.ToString())
			End Function

			''' <summary>
			''' Lets an item be used wherever a String is expected, giving the same label as
			''' ToString.
			''' </summary>
			Public Shared Widening Operator CType(ByVal op1 As ColorItem) As String
				Return op1.ToString()
			End Operator

		End Class
#End Region

#Region "定义颜色选择事件" '定义事件
		Public Class SelectedColorChangedEventArgs
			Inherits EventArgs
			Private m_Color As Color

			Public ReadOnly Property Color() As Color
				Get
					Return m_Color
				End Get
			End Property
			Public Sub New(ByVal c As Color)
				m_Color = c
			End Sub

		End Class
#End Region

#Region "定义颜色集合编号" '定义颜色集合编号
		''' <summary>
		''' All lists every public static Color property, VStudio lists a fixed sixteen colors, and
		''' Manual starts empty for AddColor.
		''' </summary>
		Public Enum ColorCollectionKind
			All = 1
			VStudio = 2
			Manual = 3
		End Enum
#End Region

		Public Event SelectedColorChanged(ByVal sender As Object, ByVal e As SelectedColorChangedEventArgs)

		Private Const CST_COLORRECT_MARGIN_LEFT As Integer = 4
		Private Const CST_COLORRECT_MARGIN As Integer = 2
		Private Const CST_COLORSTRING_PADDING As Integer = 2

#Region "定义构造函数" '定义构造函数
		Public Sub New()
			MyBase.New()
			' OwnerDrawFixed routes all item painting through ColorPicker_DrawItem.
			Me.DrawMode = DrawMode.OwnerDrawFixed
			Me.DropDownStyle = ComboBoxStyle.DropDown
			' Assigning the property rather than the field builds the VStudio list now.
			' m_enabledDefault is still False at this point, so that list has no Default entry.
			Me.PickerKind = ColorCollectionKind.VStudio
			m_enabledDefault = False
			m_defaultColor = Color.Empty
		End Sub
#End Region

#Region "属性定义" '属性定义
		Private m_pKind As ColorCollectionKind
		Private m_enabledDefault As Boolean
		Private m_defaultColor As Color

		<Category("lanveRix"), DefaultValue(ColorCollectionKind.VStudio)> _
		Public Property PickerKind() As ColorCollectionKind
			Get
				Return m_pKind
			End Get
			Set(ByVal Value As ColorCollectionKind)
                Me.SetPickerKind(Value)
            End Set
        End Property

        ''' <summary>
        ''' Read only when the list is rebuilt by assigning PickerKind; changing it afterward does
        ''' not add or remove the Default entry.
        ''' </summary>
        <Category("lanveRix"), DefaultValue(false)>
		Public property EnbaledDefault() As Boolean
            Get
                Return Me.m_enabledDefault
            End Get
            Set(ByVal Value As Boolean)
                Me.m_enabledDefault = Value
            End Set
        End Property

        ''' <summary>
        ''' Copied into the Default entry only when the list is rebuilt; later changes do not reach
        ''' an existing entry.
        ''' </summary>
        <Category("lanveRix")>
        Public Property DefaultColor() As Color
            Get
                Return Me.m_defaultColor
            End Get
            Set(ByVal Value As Color)
                Me.m_defaultColor = Value
            End Set
        End Property


		<Category("lanveRix"), Browsable(False)> _
		Public Property SelectedColor() As Color
			Get
				Return GetSelectedColor()
			End Get
			Set(ByVal Value As Color)
				SetSelectedColor(Value)
			End Set
		End Property

		''' <summary>
		''' Returns Color.Empty when nothing is selected.
		''' </summary>
		Private Function GetSelectedColor() As Color
			Dim c As Color = Color.Empty
			If Not Me.SelectedItem Is Nothing AndAlso TypeOf Me.SelectedItem Is ColorItem Then
				c = DirectCast(Me.SelectedItem, ColorItem).Color
			End If
			Return c
		End Function

		Private Sub SetSelectedColor(ByVal c As Color)
			' Color.Empty is ignored: the selection stays as it is and no event is raised.
			If c = Color.Empty Then
				Exit Sub
			End If

			' Lookup is by ARGB value, so a color given by name and the same color built from
			' components select the same item.
			Dim iIndex As Integer = IndexOf(c)
			If iIndex >= 0 Then
				If Me.SelectedIndex <> iIndex Then
					' Changing SelectedIndex also raises SelectedColorChanged through
					' OnSelectedIndexChanged, before the event below is raised.
					Me.SelectedIndex = iIndex
				End If
			Else
				UpdateCustomItem(c)
			End If
			' Raised even when the matching item was already selected, so listeners are notified
			' on every non-empty assignment.
			RaiseEvent SelectedColorChanged(Me, New SelectedColorChangedEventArgs(c))
		End Sub
#End Region

#Region "获得指定颜色的索引" '获得指定颜色的索引
		''' <summary>
		''' Linear scan comparing ToArgb values; the first match wins, so a Default entry holding a
		''' listed color is found before that color's own entry. Returns -1 when nothing matches,
		''' including on an empty list. Example: Color.FromArgb(255, 0, 0) and Color.Red give the
		''' same ToArgb value and both find the Red entry.
		''' </summary>
		Private Function IndexOf(ByVal c As Color) As Integer
			Dim ci As ColorItem
			Dim i As Integer
			Dim iFound As Integer = -1
			For i = 0 To Me.Items.Count - 1
				ci = DirectCast(Me.Items(i), ColorItem)
				If ci.Color.ToArgb() = c.ToArgb() Then
					iFound = i
					Exit For
				End If
			Next
			Return iFound
		End Function
#End Region

#Region "更新自定义项目" '更新自定义项目
		''' <summary>
		''' Keeps at most one Custom entry: the first one found is recolored, otherwise a new one is
		''' appended at the end. Example: assigning an unlisted color adds "Custom" with that color,
		''' and assigning another unlisted color later repaints that same entry instead of adding a
		''' second.
		''' </summary>
		Private Sub UpdateCustomItem(ByVal c As Color)
			Dim itemCustom As ColorItem = Nothing
			Dim ci As ColorItem
			For Each ci In Me.Items
				If ci.Kind = ColorItem.ColorItemKind.Custom Then
					itemCustom = ci
					Exit For
				End If
			Next
			If itemCustom Is Nothing Then
				itemCustom = New ColorItem(c, ColorItem.ColorItemKind.Custom)
				Me.Items.Add(itemCustom)
			Else
				itemCustom.Color = c
			End If
			Me.SelectedItem = itemCustom
			' The item object is changed in place, so the control is repainted for its swatch to
			' show the new color.
			Me.Refresh()
		End Sub

		''' <summary>
		''' Returns the index of the first Custom entry, or -1 if there is none.
		''' </summary>
		Private Function GetCustomItemIndex() As Integer
			Dim ci As ColorItem
			Dim i As Integer
			Dim iSearched As Integer = -1
			For i = 0 To Me.Items.Count - 1
				ci = DirectCast(Me.Items(i), ColorItem)
				If ci.Kind = ColorItem.ColorItemKind.Custom Then
					iSearched = i
					Exit For
				End If
			Next
			Return iSearched
		End Function
#End Region

#Region "设置颜色集" '设置颜色集
		Private Sub SetPickerKind(ByVal kind As ColorCollectionKind)
			' Each rebuild clears the list, which also drops any Custom entry and the current
			' selection.
			Select Case kind
				Case ColorCollectionKind.All
					SetColorItemsAll()
				Case ColorCollectionKind.VStudio
					SetColorItemsVStudio()
				Case Else
					Me.Items.Clear()
			End Select
			m_pKind = kind
		End Sub

		Private Sub SetColorItemsAll()
			Dim objValue As Object
			Dim property_info As System.Reflection.PropertyInfo
			Me.Items.Clear()
            AddDefaultColorItem()

			' Every public static property of Color whose value is a Color becomes one Normal
			' item, in the order reflection returns them.
			Dim arr As System.Reflection.PropertyInfo() = GetType(System.Drawing.Color).GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)

            For Each property_info In arr
                objValue = property_info.GetValue(Nothing, Nothing)
                If TypeOf objValue Is Color Then
                    Me.Items.Add(New ColorItem(CType(objValue, Color), ColorItem.ColorItemKind.Normal))
                End If
            Next

        End Sub

        Private Sub AddDefaultColorItem()
            ' When enabled, the Default entry is the first item of a rebuilt list.
            If m_enabledDefault = True Then
                Me.Items.Add(New ColorItem(m_defaultColor, ColorItem.ColorItemKind.Default))
            End If
        End Sub

        Private Sub SetColorItemsVStudio()
            Me.Items.Clear()
            AddDefaultColorItem()
            Me.Items.Add(New ColorItem(System.Drawing.Color.Black, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.White, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Maroon, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Green, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Olive, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Navy, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Purple, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Teal, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Silver, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Gray, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Red, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Lime, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Yellow, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Blue, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Magenta, ColorItem.ColorItemKind.Normal))
            Me.Items.Add(New ColorItem(System.Drawing.Color.Cyan, ColorItem.ColorItemKind.Normal))
        End Sub
#End Region

#Region "事件处理" '事件处理
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            ' With no selection the cast gives Nothing, which the test below skips, so clearing
            ' the selection raises nothing.
            Dim ci As ColorItem = DirectCast(Me.SelectedItem, ColorItem)
            If ci Is Nothing = False Then
                RaiseEvent SelectedColorChanged(Me, New SelectedColorChangedEventArgs(ci.Color))
            End If
        End Sub

        Private Sub ColorPicker_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles MyBase.MeasureItem
            e.ItemHeight = Me.ItemHeight
            e.ItemWidth = Me.DropDownWidth
        End Sub

        Private Sub ColorPicker_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MyBase.DrawItem
            ' An index outside the item range draws nothing.
            If e.Index < 0 OrElse e.Index > Me.Items.Count - 1 Then
                Exit Sub
            End If

            Dim ci As ColorItem = DirectCast(Me.Items(e.Index), ColorItem)
            e.DrawBackground()
            ' The swatch is a square sized from the item height. Example: Bounds.Top 0 and Height
            ' 16 give a border at (4, 2) sized 12 by 12 and a fill at (5, 3) sized 11 by 11. The
            ' label then starts at Bounds.X + 12 + 4 + 2 = Bounds.X + 18, 2 pixels below the top.
            Dim rectBorder As New Rectangle(CST_COLORRECT_MARGIN_LEFT, e.Bounds.Top + CST_COLORRECT_MARGIN, e.Bounds.Height - CST_COLORRECT_MARGIN_LEFT, e.Bounds.Height - CST_COLORRECT_MARGIN_LEFT)
            Dim rectFill As New Rectangle(rectBorder.X + 1, rectBorder.Y + 1, rectBorder.Width - 1, rectBorder.Height - 1)

            e.Graphics.DrawRectangle(Pens.Black, rectBorder)
            ' A new brush is created for each item's color and disposed right after the fill.
            Using brFill As New SolidBrush(ci.Color)
                e.Graphics.FillRectangle(brFill, rectFill)
            End Using
            e.Graphics.DrawString(ci.ToString(), Font, Brushes.Black, e.Bounds.X + rectBorder.Width + CST_COLORRECT_MARGIN_LEFT + CST_COLORSTRING_PADDING, e.Bounds.Y + CST_COLORSTRING_PADDING)
            e.DrawFocusRectangle()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Appends a Normal item at the end of the current list; a later PickerKind assignment
        ''' discards it.
        ''' </summary>
        Public Sub AddColor(ByVal c As Color)
            Me.Items.Add(New ColorItem(c, ColorItem.ColorItemKind.Normal))
        End Sub
#End Region
    End Class
End Namespace
