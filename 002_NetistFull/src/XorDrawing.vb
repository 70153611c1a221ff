''' <summary>
''' The zoom box of the network view. GDI+ has no XOR pen, so the previous box is erased by drawing
''' it again in the view's white background before the new box is drawn.
''' </summary>
Public Class XorDrawing

    Public Shared Sub DrawRubberBandRectangle(g As Graphics, start As Point, oldEnd As Point, newEnd As Point, eraseOld As Boolean)
        If eraseOld Then
            g.DrawRectangle(Pens.White, Box(start, oldEnd))
        End If
        Using p As New Pen(Color.Black) With {.DashStyle = Drawing2D.DashStyle.Dash}
            g.DrawRectangle(p, Box(start, newEnd))
        End Using
    End Sub

    Private Shared Function Box(a As Point, b As Point) As Rectangle
        Return Rectangle.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y))
    End Function

End Class
