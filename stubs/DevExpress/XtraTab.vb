' Stand-in for DevExpress XtraTab (XtraTabControl, XtraTabPage, TabPageChangedEventArgs), which
' is not to be had here: a plain Windows Forms TabControl and TabPage with only the members the
' label printer calls. Header colours are painted by owner-drawing the tabs.
Imports System.Drawing
Imports System.Windows.Forms

Namespace XtraTab

    Public Class XtraTabControl
        Inherits TabControl

        Public Event SelectedPageChanged(ByVal sender As Object, ByVal e As TabPageChangedEventArgs)

        Public Sub New()
            DrawMode = TabDrawMode.OwnerDrawFixed
        End Sub

        Public Property SelectedTabPageIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs())
        End Sub

        ' A page whose header colour is set is painted in that colour, otherwise in the default.
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            Dim page As TabPage = TabPages(e.Index)
            Dim xpage As XtraTabPage = TryCast(page, XtraTabPage)
            Dim back As Color = SystemColors.Control
            If xpage IsNot Nothing AndAlso Not xpage.Appearance.Header.BackColor.IsEmpty Then back = xpage.Appearance.Header.BackColor
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, page.Text, Font, e.Bounds, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage

        Private ReadOnly _appearance As New PageAppearance(Me)

        Public ReadOnly Property Appearance As PageAppearance
            Get
                Return _appearance
            End Get
        End Property
    End Class

    Public Class PageAppearance
        Private ReadOnly _header As HeaderAppearance

        Friend Sub New(ByVal page As XtraTabPage)
            _header = New HeaderAppearance(page)
        End Sub

        Public ReadOnly Property Header As HeaderAppearance
            Get
                Return _header
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Header colours of one page; Nothing (Color.Empty) means the default. A change repaints the
    ''' tab control that holds the page.
    ''' </summary>
    Public Class HeaderAppearance
        Private ReadOnly _page As XtraTabPage
        Private _backColor As Color

        Friend Sub New(ByVal page As XtraTabPage)
            _page = page
        End Sub

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
                If _page.Parent IsNot Nothing Then _page.Parent.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The gradient's second colour; the plain tabs are painted in BackColor alone.
        ''' </summary>
        Public Property BackColor2 As Color
    End Class

    Public Class TabPageChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace
