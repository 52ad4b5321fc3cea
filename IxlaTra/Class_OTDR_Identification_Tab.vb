' Lays out and paints three label/value tables with the primary trace's header: general
' identification, fiber identification and free-text notes. The constructor sets styles, label
' texts and first positions. AutoSize then lines the tables up left to right and stretches the
' notes table to the tab width and to the height of the first table. Each paint and each Refresh
' copies the header fields of the primary trace into the value column, and blanks them when no
' trace is loaded.
Imports System.Drawing.Drawing2D
Public Class Class_OTDR_Identification_Tab
    ''' <summary>
    ''' Four slots are allocated, and the constructor, Paint and AutoSize use indexes 0 to 2.
    ''' </summary>
    Public Tables() As My_Table_Class
    Private TableLeft, TableTop, Margin As Integer

    Public Sub New()
        ReDim Tables(4 - 1)
        Dim Label_Font As New Font("Segoe UI", 10, FontStyle.Bold, GraphicsUnit.Point)
        Dim Value_Font As New Font("Segoe UI", 10, FontStyle.Regular, GraphicsUnit.Point)
        Dim Notes_Font As New Font("Segoe UI", 7, FontStyle.Regular, GraphicsUnit.Point)
        Dim Left_Top_String_Format As New Drawing.StringFormat
        Left_Top_String_Format.Alignment = StringAlignment.Near
        Left_Top_String_Format.LineAlignment = StringAlignment.Near
        Dim Left_Center_String_Format As New Drawing.StringFormat
        Left_Center_String_Format.Alignment = StringAlignment.Near
        Left_Center_String_Format.LineAlignment = StringAlignment.Center
        Dim Center_Center_String_Format As New Drawing.StringFormat
        Center_Center_String_Format.Alignment = StringAlignment.Center
        Center_Center_String_Format.LineAlignment = StringAlignment.Center
        Dim Header_Brush As New SolidBrush(Color.FromArgb(255, 220, 220, 220))
        Dim Label_Brush As New SolidBrush(Color.FromArgb(255, 200, 200, 200))
        Dim Value_Brush As New SolidBrush(Color.White)
        Dim Header_Style As New My_Table_Cell_Style_Class(Header_Brush, Label_Font, Center_Center_String_Format)
        Dim Label_Style As New My_Table_Cell_Style_Class(Label_Brush, Value_Font, Left_Center_String_Format)
        Dim Value_Style As New My_Table_Cell_Style_Class(Value_Brush, Value_Font, Left_Center_String_Format)
        Dim Notes_Style As New My_Table_Cell_Style_Class(Value_Brush, Notes_Font, Left_Top_String_Format)

        ' In the constructor's first placement Row_Height is also the gap between tables, but
        ' AutoSize replaces that gap with Margin.
        Dim Row_Height As Integer = 19
        TableLeft = 15
        TableTop = 15
        Margin = 15

        'general identification table
        Dim Col_Widths As Integer() = {55, 130}
        ' There are eight heights for the seven labels below. The fiber table likewise has seven
        ' heights for six labels, and the notes table has two for one.
        Dim Row_Heights As Integer() = {Row_Height, Row_Height, Row_Height, Row_Height, Row_Height, Row_Height, Row_Height, Row_Height}
        Dim table_setup As New My_Table_Setup_Class(Header_Style, Label_Style, Value_Style, TableLeft, TableTop, 2, 7, Col_Widths, Row_Heights)
        Tables(0) = New My_Table_Class(table_setup)
        Dim table_data As String() = {My.Resources.str_Filename, My.Resources.str_Test_Date, My.Resources.str_Test_Time, My.Resources.str_Job_ID, My.Resources.str_Customer, My.Resources.str_Company, My.Resources.str_Operator}
        Tables(0).SetHeaderText(My.Resources.str_General_Identification)
        Tables(0).SetColumnTexts(0, table_data)

        'fiber identification table
        Col_Widths = {55, 220}
        Row_Heights = {Row_Height, Row_Height, Row_Height, Row_Height, Row_Height, Row_Height, Row_Height}
        ' This left edge (table 0's right plus 19) lasts only until AutoSize places the table at
        ' table 0's right plus Margin.
        table_setup = New My_Table_Setup_Class(Header_Style, Label_Style, Value_Style, Tables(0).settings.Right + Row_Height, TableTop, 2, 6, Col_Widths, Row_Heights)
        Tables(1) = New My_Table_Class(table_setup)
        table_data = {My.Resources.str_Cable_ID, My.Resources.str_Cable_Type, My.Resources.str_Fiber_ID, My.Resources.str_Fiber_Type, My.Resources.str_Location_A, My.Resources.str_Location_B}
        Tables(1).SetHeaderText(My.Resources.str_Fiber_Identification)
        Tables(1).SetColumnTexts(0, table_data)

        'additional notes table
        Label_Style = New My_Table_Cell_Style_Class(Label_Brush, Value_Font, New StringFormat)
        Value_Style = New My_Table_Cell_Style_Class(Value_Brush, Value_Font, New StringFormat)
        Col_Widths = {55, 415}
        Row_Heights = {Row_Height, 45}
        ' The table is placed below the general table here, but the AutoSize call at the end of
        ' the constructor moves it to the right of the fiber table, at TableTop.
        table_setup = New My_Table_Setup_Class(Header_Style, Label_Style, Notes_Style, TableLeft, Tables(0).settings.Bottom + Row_Height, 2, 1, Col_Widths, Row_Heights)
        Tables(2) = New My_Table_Class(table_setup)
        table_data = {My.Resources.str_Comments}
        Tables(2).SetHeaderText(My.Resources.str_Additional_Information)
        Tables(2).SetColumnTexts(0, table_data)

        AutoSize()
    End Sub

    Public Sub Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        ' Header text is reloaded on every paint, so the tables follow the primary trace without a
        ' separate notification. AutoSize runs after the text changes and before drawing.
        UpdateFromTrace(frmmain.OTDR.Graph.PrimaryTrace)
        AutoSize()
        Tables(0).Draw(e)
        Tables(1).Draw(e)
        Tables(2).Draw(e)
    End Sub

    Public Sub UpdateCell(ByRef cell As My_Table_Cell_Class, t As String)
        cell.text = t
        ' Only the cell's print rectangle is invalidated, so just that area repaints. AutoSize
        ' then recomputes the layout for the new text.
        frmMain.Tab_Identification.Invalidate(cell.rect_Print)
        AutoSize()
    End Sub

    Public Sub AutoSize()
        Dim MyWidth As Object = frmmain.Tab_Identification.Size.Width
        Tables(0).AutoSize(TableLeft, TableTop)
        Tables(1).AutoSize(Tables(0).settings.Right + Margin, TableTop)
        Tables(2).settings.Left = Tables(1).settings.Right + Margin
        Tables(2).settings.Top = TableTop
        Tables(2).settings.ColumnWidths(0) = 75
        ' The notes value column takes the width left in the tab. For example, a 900 pixel tab
        ' with the notes table starting at 520 gives 900 - (520 + 75) - 15 = 290. Anything under
        ' 30 is raised to 30.
        Tables(2).settings.ColumnWidths(1) = MyWidth - (Tables(2).settings.Left + Tables(2).settings.ColumnWidths(0)) - Margin
        If Tables(2).settings.ColumnWidths(1) < 30 Then Tables(2).settings.ColumnWidths(1) = 30
        ' The notes row is stretched so the notes table ends level with the general table. If
        ' table 0 is 152 high and the first row is 19, the notes row becomes 133.
        Tables(2).settings.RowHeights(1) = Tables(0).Height - Tables(2).settings.RowHeights(0)
        Tables(2).Resize(Tables(1).settings.Right + Margin, TableTop)
    End Sub

    Public Sub Refresh()
        UpdateFromTrace(frmmain.OTDR.Graph.PrimaryTrace)
    End Sub

    Public Sub UpdateFromTrace(ByRef t As OTDR_Trace_Class)
        ' The array sizes match the seven, six and one labels set in the constructor, and the
        ' values stay blank when no trace is loaded.
        Dim general_identification As String() = {"", "", "", "", "", "", ""}
        Dim fiber_identification As String() = {"", "", "", "", "", ""}
        Dim additional_notes As String() = {""}
        If t Is Nothing Then
            Tables(0).SetColumnTexts(1, general_identification)
            Tables(1).SetColumnTexts(1, fiber_identification)
            Tables(2).SetColumnTexts(1, additional_notes)
            Exit Sub
        End If
        general_identification(0) = System.IO.Path.GetFileName(t.FilePath)
        ' TestDate is split on spaces. The first token is shown as the date, and the second and
        ' third tokens are joined as the time, so "a b c" gives date "a" and time "b c". With
        ' fewer than three tokens the time lookup throws, and the time is left blank.
        general_identification(1) = t.Header.TestDate.Split(" ")(0)
        Try
            general_identification(2) = t.Header.TestDate.Split(" ")(1) & " " & t.Header.TestDate.Split(" ")(2)
        Catch ex As Exception
            'ignore index out-of-bounds exceptions, if we can't parse the time, we won't display it
            general_identification(2) = ""
        End Try
        general_identification(3) = t.Header.JobID
        general_identification(4) = t.Header.Customer
        general_identification(5) = t.Header.Company
        general_identification(6) = t.Header.OperatorName
        fiber_identification(0) = t.Header.CableID
        fiber_identification(1) = t.Header.CableType
        fiber_identification(2) = t.Header.FiberID
        fiber_identification(3) = t.Header.FiberType
        fiber_identification(4) = t.Header.LocationFrom
        fiber_identification(5) = t.Header.LocationTo
        additional_notes(0) = t.Header.Notes
        Tables(0).SetColumnTexts(1, general_identification)
        Tables(1).SetColumnTexts(1, fiber_identification)
        Tables(2).SetColumnTexts(1, additional_notes)
    End Sub
End Class
