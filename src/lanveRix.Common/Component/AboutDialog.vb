' An About dialog that fills its labels from assembly metadata, lists the other loaded assemblies
' with their versions, and paints drop-shadowed title and subtitle text on the header panel. Most
' properties pass straight through to one label's text. Initialize fills the labels and the
' product list from an AssemblyInfo. ExecutePerformLayout positions the subtitle from the title
' label's current position and width, so call it after the title text and layout are final. The
' header Paint handler then draws both strings at their labels' positions.
Imports System
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel
Imports System.Drawing

Namespace Component
Public Class AboutDialog
    ''' <summary>
    ''' Pixel gap between the end of the title and the subtitle; zero places the subtitle directly
    ''' after the title.
    ''' </summary>
    Const CST_TITLEANDSUBTITLE_PADDING As Integer = 0
    ''' <summary>
    ''' The shadow is drawn this many pixels right of and below each string.
    ''' </summary>
    Const CST_SHADOW_OFFSET As Integer = 4

    ''' <summary>
    ''' The getter returns the prefixed form text, so the round trip is not symmetric: setting "X"
    ''' gives "About X", and writing that value back gives "About About X".
    ''' </summary>
    Public Property Caption() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = "About " & Value
        End Set
    End Property
    ''' <summary>
    ''' Same asymmetry as Caption: the setter appends "©", and the getter returns the label text
    ''' with it.
    ''' </summary>
    Public Property Company() As String
        Get
            Return Me.lblCompany.Text
        End Get
        Set(ByVal Value As String)
            Me.lblCompany.Text = Value & "©"
        End Set
    End Property
    Public Property Title() As String
        Get
            Return Me.lblTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.lblTitle.Text = Value
        End Set
    End Property
    Public Property SubTitle() As String
        Get
            Return Me.lblSubTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.lblSubTitle.Text = Value
        End Set
    End Property
    Public Property SoftwareName() As String
        Get
            Return Me.lblSoftwareName.Text
        End Get
        Set(ByVal Value As String)
            Me.lblSoftwareName.Text = Value
        End Set
    End Property

    Public Property Registed() As String
        Get
            Return Me.lblRegsterUser.Text
        End Get
        Set(ByVal Value As String)
            Me.lblRegsterUser.Text = Value
        End Set
    End Property
    Public Property Version() As String
        Get
            Return Me.lblVersion.Text
        End Get
        Set(ByVal Value As String)
            Me.lblVersion.Text = Value
        End Set
    End Property
    Public Property Copyright() As String
        Get
            Return Me.lblCopyright.Text
        End Get
        Set(ByVal Value As String)
            Me.lblCopyright.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Shown through the picture box's BackgroundImage, not its Image.
    ''' </summary>
    Public Property ProductIcon() As Image
        Get
            Return Me.picIcon.BackgroundImage
        End Get
        Set(ByVal Value As Image)
            Me.picIcon.BackgroundImage = Value
        End Set
    End Property

    Public Property AddtionName() As String
        Get
            Return Me.lblAddtionName.Text
        End Get
        Set(ByVal Value As String)
            Me.lblAddtionName.Text = Value
        End Set
    End Property
    Public Property AddtionVersion() As String
        Get
            Return Me.lblAddtionVersion.Text
        End Get
        Set(ByVal Value As String)
            Me.lblAddtionVersion.Text = Value
        End Set
    End Property

    Private WithEvents m_MainWnd As Form

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' ExcludeAssList must not be Nothing, because Array.IndexOf throws on a null array. SubTitle,
    ''' SoftwareName and Caption are left untouched here.
    ''' </summary>
    Public Sub Initialize(ByVal AssInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByVal ExcludeAssList() As String)
        Me.Company = AssInfo.CompanyName
        Me.Title = AssInfo.Title
        Me.Registed = String.Empty
        Me.Version = AssInfo.Version.ToString
        Me.Copyright = String.Empty
        ' BeginUpdate and EndUpdate suppress redraws while the items are rebuilt.
        Me.lvProducts.BeginUpdate()
        Me.lvProducts.Items.Clear()

        For Each ass As System.Reflection.Assembly In AssInfo.LoadedAssemblies
            ' Matching uses the simple assembly name and is case-sensitive. The entry assembly
            ' itself is always skipped.
            If ass.GetName().Name <> AssInfo.AssemblyName AndAlso Array.IndexOf(ExcludeAssList, ass.GetName().Name) < 0 Then
                Dim item As New System.Windows.Forms.ListViewItem(ass.GetName().Name)
                item.SubItems.Add(ass.GetName().Version.ToString)
                Me.lvProducts.Items.Add(item)
            End If
        Next
        ' Sorts ascending by item text, which is the assembly name.
        Me.lvProducts.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvProducts.Sort()
        Me.lvProducts.EndUpdate()
    End Sub

    Public Sub ExecutePerformLayout()
        ' Example: a title at Left 10 with Width 120 puts the subtitle at 130.
        Me.lblSubTitle.Left = Me.lblTitle.Left + Me.lblTitle.Width + CST_TITLEANDSUBTITLE_PADDING
    End Sub

    Private Sub pnlHeader_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlHeader.Paint
        Me.DrawSoftwareTitleInSadows(e.Graphics)
    End Sub

    ''' <summary>
    ''' Each string is drawn twice: first in dark gray at the offset, then in black at the label's
    ''' Left and Top, so the black text sits over its shadow. The label coordinates are used as
    ''' panel coordinates.
    ''' </summary>
    Private Sub DrawSoftwareTitleInSadows(ByVal g As Graphics)
        g.TextRenderingHint = TextRenderingHint.AntiAlias
        g.DrawString(Me.lblTitle.Text, Me.lblTitle.Font, Brushes.DarkGray,
            lblTitle.Left + CST_SHADOW_OFFSET, Me.lblTitle.Top + CST_SHADOW_OFFSET)
        g.DrawString(Me.lblTitle.Text, Me.lblTitle.Font, Brushes.Black,
            Me.lblTitle.Left, Me.lblTitle.Top)
        g.DrawString(Me.lblSubTitle.Text, Me.lblSubTitle.Font, Brushes.DarkGray,
            lblSubTitle.Left + CST_SHADOW_OFFSET, Me.lblSubTitle.Top + CST_SHADOW_OFFSET)
        g.DrawString(Me.lblSubTitle.Text, Me.lblSubTitle.Font, Brushes.Black,
            Me.lblSubTitle.Left, Me.lblSubTitle.Top)
    End Sub
End Class
End Namespace
