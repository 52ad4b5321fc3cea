' Bundles the fill brush, font, text brush, string format and left margin used by cells; both
' constructors give black text and zero margin, and the parameterless one also gives a white fill
' and 8-point Segoe UI.
Option Explicit On

Imports System.Drawing.Drawing2D

Public Class My_Table_Cell_Style_Class
    Public brush As SolidBrush
    Public font As Font
    Public foreColor As Brush
    Public format As StringFormat
    Public leftMargin As Integer

    Public Sub New()
        brush = New SolidBrush(Color.White)
        font = New Font("Segoe UI", 8.0, FontStyle.Regular)
        format = New StringFormat
        foreColor = Brushes.Black
        leftMargin = 0
    End Sub

    Public Sub New(ByVal b As SolidBrush, ByVal f As Font, ByVal t As StringFormat)
        brush = b
        font = f
        format = t
        leftMargin = 0
        foreColor = Brushes.Black
    End Sub
End Class
