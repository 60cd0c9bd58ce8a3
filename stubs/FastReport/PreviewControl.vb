' Stand-in for the FastReport report engine's preview control: draws the texts of the pages that
' Report.ShowPrepared hands it at their places, one page below the other.
Namespace FastReport.Preview

    Public Class PreparedText
        Public Bounds As RectangleF
        Public Text As String
        Public Font As Font
    End Class

    Public Class PreparedPage
        Public Size As SizeF
        Public ReadOnly Texts As New List(Of PreparedText)
    End Class

    Public Class PreviewControl
        Inherits UserControl

        Public Property PageOffset As Point
        ''' <summary>
        ''' This stub only stores the directory and offers no saving, whereas FastReport uses it as
        ''' the starting folder when the prepared report is saved from the preview.
        ''' </summary>
        Public Property SaveInitialDirectory As String
        Public ReadOnly Property PreparedPages As New List(Of PreparedPage)

        Public Sub New()
            AutoScroll = True
            DoubleBuffered = True
        End Sub

        Friend Sub ShowPages(ByVal pages As IEnumerable(Of PreparedPage))
            PreparedPages.Clear()
            PreparedPages.AddRange(pages)
            AutoScrollMinSize = New Size(CInt(PreparedPages.Select(Function(p) p.Size.Width).DefaultIfEmpty().Max()) + 2 * PageOffset.X,
                                         CInt(PreparedPages.Sum(Function(p) p.Size.Height + PageOffset.Y)) + PageOffset.Y)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim fLeft As Single = AutoScrollPosition.X + PageOffset.X
            Dim fTop As Single = AutoScrollPosition.Y + PageOffset.Y
            For Each page As PreparedPage In PreparedPages
                e.Graphics.FillRectangle(Brushes.White, fLeft, fTop, page.Size.Width, page.Size.Height)
                For Each text As PreparedText In page.Texts
                    Dim rcText As RectangleF = text.Bounds
                    rcText.Offset(fLeft, fTop)
                    e.Graphics.DrawString(text.Text, text.Font, Brushes.Black, rcText)
                Next
                fTop += page.Size.Height + PageOffset.Y
            Next
        End Sub
    End Class
End Namespace
