' Shows a text file read-only in a rich text box, one line at a time, with a context menu of
' encodings that reloads the same file. Load opens the file through FileReader, using either a
' detected encoding or one chosen from the menu. Each line passes through OnBeforeLineAdded, where
' BeforeLineAdd handlers may cancel it or change its font and color before AddLine appends it.
' m_htEncodings maps each menu item's text to its Encoding and is filled together with the menu,
' so a menu click resolves back to an Encoding by name.
Imports System.ComponentModel
Imports lanveRix.Common.Utility
Imports System.Text
Imports System.Globalization


Namespace Component

    ''' <summary>
    ''' 具有简单读取文本文件功能的 RichTextBox
    ''' </summary>
    Public Class RichTextBoxPlus
        Inherits RichTextBox

#Region "事件定义"
        ''' <summary>
        ''' Shared base for the cancelable event arguments; the protected constructor means only
        ''' derived classes create it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public MustInherit Class CountRichTextBoxEventArgs
            Inherits EventArgs

            Private m_Cancel As Boolean = False
            ''' <summary>
            ''' 指示是否需要取消行的添加(默认为False)
            ''' </summary>
            Public Property Cancel() As Boolean
                Get
                    Return m_Cancel
                End Get
                Set(ByVal Value As Boolean)
                    m_Cancel = Value
                End Set
            End Property

            Protected Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Raised once per line; handlers may change Font and Color or set Cancel, but the text
        ''' itself is read-only.
        ''' </summary>
        Public Class BeforeLineAddEventArgs
            Inherits CountRichTextBoxEventArgs

            Private m_Font As Font
            ''' <summary>
            ''' 获取或设置新添加行的Font
            ''' </summary>
            Public Property Font() As Font
                Get
                    Return m_Font
                End Get
                Set(ByVal Value As Font)
                    m_Font = Value
                End Set
            End Property

            Private m_Color As Color
            ''' <summary>
            ''' 获取或设置新添加行的ForeColor
            ''' </summary>
            Public Property Color() As Color
                Get
                    Return m_Color
                End Get
                Set(ByVal Value As Color)
                    m_Color = Value
                End Set
            End Property

            Private m_Text As String
            ''' <summary>
            ''' 获取所添加行的内容
            ''' </summary>
            Public ReadOnly Property Text() As String
                Get
                    Return m_Text
                End Get
            End Property

            Public Sub New(ByVal Text As String, ByVal Font As Font, ByVal Color As Color)
                m_Text = Text
                m_Font = Font
                m_Color = Color
            End Sub

        End Class

        Public Event BeforeLineAdd As BeforeLineAddEventHandler
        Public Delegate Sub BeforeLineAddEventHandler(ByVal sender As Object, ByVal e As BeforeLineAddEventArgs)
#End Region

#Region "变量定义"
        Private m_blnInit As Boolean    '加载文件时为 True
        Private m_FileName As String
        ''' <summary>
        ''' Keyed by EncodingName, the same string used as each menu item's text.
        ''' </summary>
        Private m_htEncodings As Hashtable
        Private WithEvents m_cmEncodings As ContextMenu
#End Region

#Region "方法定义"
        Public ReadOnly Property FileName() As String
            Get
                Return m_FileName
            End Get
        End Property

        ''' <summary>
        ''' 获取当前插入点所在行的行号
        ''' </summary>
        Public ReadOnly Property CurrentCursorLine() As Integer
            Get
                Dim iLine As Integer = 0
                ' Returns 0 while a load is in progress. Otherwise GetLineFromCharIndex is
                ' zero-based, so a caret in the third line gives 2 + 1 = 3.
                If Me.m_blnInit = False Then
                    iLine = Me.GetLineFromCharIndex(Me.SelectionStart) + 1
                End If
                Return iLine
            End Get
        End Property

        Private Sub CreateEncodingMenuItems()
            ' The menu replaces any ContextMenu already assigned, so the control's shortcut menu
            ' is only this encoding list.
            Me.m_cmEncodings = New ContextMenu
            Me.ContextMenu = Me.m_cmEncodings
            ' One item per distinct ANSI code-page encoding among all cultures. Entries are
            ' keyed by EncodingName, so a repeated name is skipped.
            For Each ci As CultureInfo In CultureInfo.GetCultures(CultureTypes.AllCultures)
                Dim enc As Encoding = System.Text.Encoding.GetEncoding(ci.TextInfo.ANSICodePage)
                If Me.m_htEncodings.Contains(enc.EncodingName) = False Then
                    Me.m_htEncodings.Add(enc.EncodingName, enc)
                    ' The item text is EncodingName, which OnContextMenuItemsClick uses as the key
                    ' back into m_htEncodings.
                    Dim mi As New MenuItem(enc.EncodingName, New EventHandler(AddressOf OnContextMenuItemsClick))
                    mi.RadioCheck = True
                    Me.m_cmEncodings.MenuItems.Add(mi)
                End If
            Next
        End Sub

        Public Sub New()
            Me.ReadOnly = True
            WordWrap = False
            m_FileName = ""
            m_blnInit = False
            ' The table must exist before CreateEncodingMenuItems runs, since that method fills
            ' it.
            Me.m_htEncodings = New Hashtable
            CreateEncodingMenuItems()
        End Sub

        ''' <summary>
        ''' Passing Nothing for enc uses the encoding FileReader reports and marks it in the menu; a
        ''' given encoding is marked by the caller instead. Any exception ends the load with
        ''' FileName reset to an empty string, and lines already appended stay in the box.
        ''' </summary>
        Private Overloads Sub Load(ByVal FileName As String, ByVal enc As Encoding)
            Try
                ' Set first so CurrentCursorLine reports 0 for the whole load; it is cleared in
                ' Finally even when reading fails.
                Me.m_blnInit = True
                Me.m_FileName = FileName
                MyBase.Clear()

                Dim tsr As FileReader
                Dim strLine As String
                If enc Is Nothing Then
                    tsr = New FileReader(FileName, True)
                    RadioCheckEncodingItem(tsr.CurrentEncoding)
                Else
                    tsr = New FileReader(FileName, enc, True)
                End If


                If tsr Is Nothing = False Then
                    For Each strLine In tsr.Comments
                        OnBeforeLineAdded(strLine)
                    Next
                    ' Moves the caret back to the start after all lines are appended.
                    SelectionStart = 0
                End If

            Catch ex As Exception
                Me.m_FileName = ""

            Finally
                Me.m_blnInit = False
            End Try
        End Sub

        Private Sub RadioCheckEncodingItem(ByVal enc As Encoding)
            Dim encodingItem As MenuItem
            For Each encodingItem In Me.ContextMenu.MenuItems
                ' Case-insensitive match on the menu text; an encoding absent from the table
                ' leaves every item unchecked.
                If String.Compare(encodingItem.Text, enc.EncodingName, True) = 0 AndAlso Me.m_htEncodings.Contains(enc.EncodingName) Then
                    encodingItem.Checked = True
                Else
                    encodingItem.Checked = False
                End If
            Next
        End Sub
        ''' <summary>
        ''' 初始化显示文本文件[默认使用自动检测到的文件编码格式,可通过更改菜单项进行更改]
        ''' </summary>
        ''' <param name="FileName">文件路径</param>
        Public Overloads Sub Load(ByVal FileName As String)
            Load(FileName, Nothing)
        End Sub
        ''' <summary>
        ''' 清除已加载的行
        ''' </summary>
        Public Overloads Sub Clear()
            ' 重置文件名及内容
            m_FileName = ""
            ' Resetting the flag lets CurrentCursorLine report real line numbers again.
            m_blnInit = False
            MyBase.Clear()
        End Sub

        ''' <summary>
        ''' 内部处理添加行到文本内容
        ''' </summary>
        ''' <param name="line">预添加的行的值</param>
        Protected Overridable Sub OnBeforeLineAdded(ByVal line As String)
            ' The event starts with the control's own Font and ForeColor, so lines nobody handles
            ' use those.
            Dim e As BeforeLineAddEventArgs = _
                New BeforeLineAddEventArgs(line, Me.Font, Me.ForeColor)
            RaiseEvent BeforeLineAdd(Me, e)
            ' A handler that sets Cancel drops the line entirely; nothing is appended for it.
            If e.Cancel = False Then
                AddLine(e.Text, e.Font, e.Color)
            End If
        End Sub


        ''' <summary>
        ''' 添加行到文本内容
        ''' </summary>
        ''' <param name="line">预添加的行的值</param>
        ''' <param name="font">指定用于新添加行的Font对象</param>
        ''' <param name="color">指定用于新添加行的Color对象</param>
        Private Sub AddLine(ByVal line As String, ByVal font As Font, ByVal color As Color)
            ' Font and color come from BeforeLineAdd and are assigned to the selection before the
            ' line is appended.
            SelectionFont = font
            SelectionColor = color
            ' Each line is terminated with a line feed, which Mono's text box also breaks on.
            AppendText(line & vbLf)
        End Sub

        ''' <summary>
        ''' Reloads the current file with the chosen encoding and then checks that encoding's item;
        ''' the item text is the lookup key in m_htEncodings.
        ''' </summary>
        Private Sub OnContextMenuItemsClick(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf sender Is MenuItem Then
                Dim miClicked As MenuItem = CType(sender, MenuItem)
                If Me.m_htEncodings.Contains(miClicked.Text) Then
                    Dim enc As Encoding = CType(Me.m_htEncodings(miClicked.Text), Encoding)
                    Me.Load(Me.m_FileName, enc)
                    RadioCheckEncodingItem(enc)
                End If
            End If
        End Sub

#End Region
    End Class
End Namespace
