' Holds one table cell's text, style and bounds, and paints it as a black outline filled with the
' style brush, with the text laid out inside an inset print rectangle.
Option Explicit On

Public Class My_Table_Cell_Class
    Public rect As Rectangle
    Public rect_Print As Rectangle
    Public text As String
    Public style As My_Table_Cell_Style_Class

    Public Sub New(ByVal t As String, ByVal r As Rectangle, ByVal s As My_Table_Cell_Style_Class)
        text = t
        rect = r
        style = s

        ' init print rectangle
        rect_Print = New Rectangle(r.Left + 1 + style.leftMargin, r.Top + 1, r.Width - 2 - style.leftMargin, r.Height - 2)
    End Sub

    Public Sub Draw(ByRef e As PaintEventArgs)
        e.Graphics.DrawRectangle(Pens.Black, rect)
        e.Graphics.FillRectangle(style.brush, rect.X + 1, rect.Y + 1, rect.Width - 1, rect.Height - 1)
        e.Graphics.DrawString(text, style.font, style.foreColor, rect_Print, style.format)
    End Sub

    Public Sub Resize(ByRef newSize As Rectangle)
        rect = newSize
        rect_Print = New Rectangle(rect.Left + 1 + style.leftMargin, rect.Top + 1, rect.Width - 2 - style.leftMargin, rect.Height - 2)
    End Sub
End Class
