''' <summary>
''' The Measurements sub-tab: what cursors A and B measure on the primary trace, laid out like the
''' Summary tab. Every cursor move calls UpdateFromTrace, so the values follow the cursors.
''' </summary>
Public Class Class_OTDR_Measurement_Tab
    Public Tables(1) As My_Table_Class
    Private TableLeft, TableTop, Margin As Integer

    Public Sub New()
        Dim Font_Heading As New Font("Segoe UI", 10, FontStyle.Bold, GraphicsUnit.Point)
        Dim Font_Standard As New Font("Segoe UI", 10, FontStyle.Regular, GraphicsUnit.Point)
        Dim Format_Left As New StringFormat() With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
        Dim Format_Center As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        Dim Header_Style As New My_Table_Cell_Style_Class(New SolidBrush(Color.FromArgb(255, 220, 220, 220)), Font_Heading, Format_Center)
        Dim Even_Style As New My_Table_Cell_Style_Class(New SolidBrush(Color.FromArgb(255, 200, 200, 200)), Font_Standard, Format_Left)
        Dim DefaultCellStyle As New My_Table_Cell_Style_Class(New SolidBrush(Color.White), Font_Standard, Format_Left)
        DefaultCellStyle.leftMargin = 4
        Dim CellHeight As Integer = 19

        TableLeft = 15
        TableTop = 15
        Margin = 15

        ' As on the Summary tab, RowHeights is one entry longer than Texts.
        Dim Texts = New String() {My.Resources.str_A_Distance, My.Resources.str_B_Distance, My.Resources.str_2_Point_Distance}
        Dim Setup As New My_Table_Setup_Class(Header_Style, Even_Style, DefaultCellStyle, TableLeft, TableTop, 2, Texts.Length, New Integer() {100, 100}, New Integer() {CellHeight, CellHeight, CellHeight, CellHeight})
        Tables(0) = New My_Table_Class(Setup)
        Tables(0).SetHeaderText(My.Resources.str_Distance_Measurements)
        Tables(0).SetColumnTexts(0, Texts)

        Texts = New String() {My.Resources.str_A_Loss, My.Resources.str_B_Loss, My.Resources.str_2_Point_Loss, My.Resources.str_2_point_Att}
        Setup = New My_Table_Setup_Class(Header_Style, Even_Style, DefaultCellStyle, Tables(0).settings.Right + Margin, TableTop, 2, Texts.Length, New Integer() {100, 100}, New Integer() {CellHeight, CellHeight, CellHeight, CellHeight, CellHeight})
        Tables(1) = New My_Table_Class(Setup)
        Tables(1).SetHeaderText(My.Resources.str_Loss_Measurements)
        Tables(1).SetColumnTexts(0, Texts)

        AutoSize()
    End Sub

    Public Sub Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Tables(0).Draw(e)
        Tables(1).Draw(e)
    End Sub

    Public Sub AutoSize()
        Tables(0).AutoSize(TableLeft, TableTop)
        Tables(1).AutoSize(Tables(0).settings.Right + Margin, TableTop)
    End Sub

    ''' <summary>
    ''' Measures both cursors again on the primary trace, since the load and IOR change call this
    ''' before the graph refreshes the cursors. With no trace every value is blank. The 2-point
    ''' values run from the nearer cursor to the farther.
    ''' </summary>
    Public Sub UpdateFromTrace(ByRef Trace As OTDR_Trace_Class)
        Dim values(6) As String
        If Trace IsNot Nothing AndAlso frmMain.OTDR.Graph.PrimaryTraceCurve IsNot Nothing Then
            Dim a As Class_OTDR_Cursor = frmMain.OTDR.Graph.Cursors(0)
            Dim b As Class_OTDR_Cursor = frmMain.OTDR.Graph.Cursors(1)
            a.RefreshLossMeasurement()
            b.RefreshLossMeasurement()
            Dim first As Integer = CInt(Math.Min(a.Index, b.Index))
            Dim second As Integer = CInt(Math.Max(a.Index, b.Index))
            Dim points = frmMain.OTDR.Graph.PrimaryTraceCurve.Points
            values(0) = a.DistanceString
            values(1) = b.DistanceString
            values(2) = FormatNumber(points(second).X - points(first).X, 4, TriState.True, TriState.False, TriState.UseDefault) & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            values(3) = a.LossString
            values(4) = b.LossString
            values(5) = FormatNumber(points(first).Y - points(second).Y, 3, TriState.True, TriState.False, TriState.UseDefault) & " dB"
            values(6) = frmMain.dBperKmLoss(first, second)
        End If
        For row As Integer = 0 To 2
            Tables(0).SetCellText(row, 1, values(row))
        Next
        For row As Integer = 0 To 3
            Tables(1).SetCellText(row, 1, values(row + 3))
        Next
        AutoSize()
        frmMain.Tab_Measurements.Invalidate()
    End Sub

End Class
