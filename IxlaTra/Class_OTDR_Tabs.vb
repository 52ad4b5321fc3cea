''' <summary>
''' Runs two tabs of the main form. The first class shows up to two scope images side by side in
''' picture boxes on frmMain, sizes each box to its image, and keeps the second box to the right of
''' the first. The second class builds three label/value tables on the summary tab and keeps direct
''' links to their value cells in a structure. UpdateFromTrace fills those cells from a trace, and
''' every write goes through UpdateCell, which invalidates the cell and re-runs AutoSize so the
''' tables stay packed left to right. Clicking the first table recomputes the primary trace's
''' pass/fail result and shows the reasons for a failure.
''' </summary>
Public Class Class_OTDR_Scope_Tab
    ''' <summary>
    ''' Both boxes are read from frmMain once, when this object is created. Every method below works
    ''' on these two references.
    ''' </summary>
    Public ScopeImage As PictureBox = frmMain.PictureBox_Scope
    Public ScopeImage2 As PictureBox = frmMain.PictureBox_Scope2

    ''' <summary>
    ''' The file is read into memory, so it is not held open while the bitmap is in use. This
    ''' throws if the path is missing or is not a readable image.
    ''' </summary>
    Public Sub SetImage(Path As String)
        ScopeImage.Image = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(Path)))
        ' The box takes the bitmap's own pixel size, so a large image grows the control instead of
        ' being scaled down.
        ScopeImage.Size = ScopeImage.Image.Size
        ' The second box is moved to sit 25 pixels to the right of the first box's new right edge,
        ' on the same top line. SetImage2 never moves anything, so this step keeps the pair from
        ' overlapping.
        ScopeImage2.Location = New Point(ScopeImage.Location.X + ScopeImage.Size.Width + 25, ScopeImage.Location.Y)
    End Sub
    ''' <summary>
    ''' Loads the second image the same way as SetImage. Only this box's size changes, because
    ''' nothing is placed to the right of it.
    ''' </summary>
    Public Sub SetImage2(Path As String)
        ScopeImage2.Image = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(Path)))
        ScopeImage2.Size = ScopeImage2.Image.Size
    End Sub
    ''' <summary>
    ''' This overload shows a bitmap the caller has already loaded, and the box keeps a reference to
    ''' that same object. Passing Nothing clears the box to its placeholder size instead.
    ''' </summary>
    Public Sub SetImage(ByRef Image As Bitmap)
        If IsNothing(Image) Then
            ClearImage()
        Else
            ScopeImage.Image = Image
            ScopeImage.Size = ScopeImage.Image.Size
            ScopeImage2.Location = New Point(ScopeImage.Location.X + ScopeImage.Size.Width + 25, ScopeImage.Location.Y)
        End If
    End Sub
    Public Sub SetImage2(ByRef Image As Bitmap)
        If IsNothing(Image) Then
            ClearImage2()
        Else
            ScopeImage2.Image = Image
            ScopeImage2.Size = ScopeImage2.Image.Size
        End If
    End Sub
    ''' <summary>
    ''' Removes the first image and shrinks its box back to a fixed 200 by 180 placeholder. The
    ''' second box is then moved back into place next to it.
    ''' </summary>
    Public Sub ClearImage()
        ScopeImage.Image = Nothing
        ScopeImage.Size = New Size(200, 180)
        ScopeImage2.Location = New Point(ScopeImage.Location.X + ScopeImage.Size.Width + 25, ScopeImage.Location.Y)
    End Sub
    ''' <summary>
    ''' Only the second box is reset, since its size does not affect where the first box sits.
    ''' </summary>
    Public Sub ClearImage2()
        ScopeImage2.Image = Nothing
        ScopeImage2.Size = New Size(200, 180)
    End Sub
End Class
''' <summary>
''' Draws and fills the summary tab. The tables are laid out in code and painted through Paint, and
''' their values come from one trace at a time.
''' </summary>
Public Class Class_OTDR_Summary_Tab
    ''' <summary>
    ''' Holds links to the value cells created in New, so callers can update a value by name instead
    ''' of by table, column and row index.
    ''' </summary>
    Public Structure CellQuickLinks
        Public SpanLength As My_Table_Cell_Class
        Public SpanLoss As My_Table_Cell_Class
        Public SpanAtt As My_Table_Cell_Class
        Public SpanLossLimit As My_Table_Cell_Class
        Public SystemORL As My_Table_Cell_Class
        Public PassFail As My_Table_Cell_Class
        Public Wavelength As My_Table_Cell_Class
        Public Range As My_Table_Cell_Class
        Public PulseWidth As My_Table_Cell_Class
        Public Duration As My_Table_Cell_Class
        Public Resolution As My_Table_Cell_Class
        Public DataPoints As My_Table_Cell_Class
        Public IOR As My_Table_Cell_Class
        Public SpliceDetThresh As My_Table_Cell_Class
        Public ReflectionDetThresh As My_Table_Cell_Class
        Public EOFDetThresh As My_Table_Cell_Class
    End Structure
    ''' <summary>
    ''' Only indexes 0 to 2 are filled in and drawn: results, parameters and settings, placed left
    ''' to right.
    ''' </summary>
    Public Tables(3) As My_Table_Class
    ''' <summary>
    ''' TableLeft and TableTop set the first table's corner. Margin is the horizontal gap that
    ''' AutoSize leaves between tables.
    ''' </summary>
    Private TableLeft, TableTop, Margin As Integer
    Private DefaultCellStyle As My_Table_Cell_Style_Class
    ''' <summary>
    ''' This style is the same as DefaultCellStyle except for its red text. UpdateFromTrace switches
    ''' a cell to it to mark a failed or out-of-limit value.
    ''' </summary>
    Private RedFontCellStyle As My_Table_Cell_Style_Class
    Public Cells As CellQuickLinks
    ''' <summary>
    ''' Builds the three tables, labels their first column from resources, packs them with AutoSize,
    ''' and only then records the value cells in Cells.
    ''' </summary>
    Public Sub New()
        Dim Font_Heading As New Font("Segoe UI", 10, FontStyle.Bold, GraphicsUnit.Point)
        Dim Font_Standard As New Font("Segoe UI", 10, FontStyle.Regular, GraphicsUnit.Point)

        Dim Format_Left As New StringFormat() With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
        Dim Format_Center As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        Dim Brush_Header As New SolidBrush(Color.FromArgb(255, 220, 220, 220))
        Dim Brush_Even As New SolidBrush(Color.FromArgb(255, 200, 200, 200))
        Dim Brush_Odd As New SolidBrush(Color.White)
        Dim Header_Style As New My_Table_Cell_Style_Class(Brush_Header, Font_Heading, Format_Center)
        Dim Even_Style As New My_Table_Cell_Style_Class(Brush_Even, Font_Standard, Format_Left)
        Dim Setup As My_Table_Setup_Class
        Dim ColumnWidths() As Integer
        Dim RowHeights() As Integer
        Dim Texts() As String

        ' Every row in all three tables uses this same height in pixels.
        Dim CellHeight As Integer = 19

        DefaultCellStyle = New My_Table_Cell_Style_Class(Brush_Odd, Font_Standard, Format_Left)
        DefaultCellStyle.leftMargin = 4
        RedFontCellStyle = New My_Table_Cell_Style_Class(Brush_Odd, Font_Standard, Format_Left)
        RedFontCellStyle.foreColor = Brushes.Red
        RedFontCellStyle.leftMargin = 4

        TableLeft = 15
        TableTop = 15
        Margin = 15

        'Test Results
        ColumnWidths = New Integer() {100, 100}
        ' In each table, RowHeights has one more entry than Texts, while Texts.Length is passed as
        ' the row count.
        RowHeights = New Integer() {CellHeight, CellHeight, CellHeight, CellHeight, CellHeight, CellHeight, CellHeight}
        Texts = New String() {My.Resources.str_Span_Length, My.Resources.str_Span_Loss, My.Resources.str_Span_Loss_Limit, My.Resources.str_2_point_Att, My.Resources.str_System_ORL, My.Resources.str_Pass_Fail}
        Setup = New My_Table_Setup_Class(Header_Style, Even_Style, DefaultCellStyle, TableLeft, TableTop, ColumnWidths.Length, Texts.Length, ColumnWidths, RowHeights)
        Tables(0) = New My_Table_Class(Setup)
        Tables(0).SetHeaderText(My.Resources.str_Test_Results)
        Tables(0).SetColumnTexts(0, Texts)

        'Test Parameters
        ColumnWidths = New Integer() {75, 100}
        RowHeights = New Integer() {CellHeight, CellHeight, CellHeight, CellHeight, CellHeight, CellHeight, CellHeight}
        Texts = New String() {My.Resources.str_Wavelength, My.Resources.str_Range, My.Resources.str_Pulse_Width, My.Resources.str_Averages, My.Resources.str_Resolution, My.Resources.str_Data_Points}
        ' This start position is only provisional. The AutoSize call further down places every
        ' table again, using Margin for the gaps.
        Setup = New My_Table_Setup_Class(Header_Style, Even_Style, DefaultCellStyle, Tables(0).settings.Right + CellHeight, TableTop, ColumnWidths.Length, Texts.Length, ColumnWidths, RowHeights)
        Tables(1) = New My_Table_Class(Setup)
        Tables(1).SetHeaderText(My.Resources.str_Test_Parameters)
        Tables(1).SetColumnTexts(0, Texts)

        'Test Settings
        ColumnWidths = New Integer() {150, 100}
        RowHeights = New Integer() {CellHeight, CellHeight, CellHeight, CellHeight, CellHeight}
        Texts = New String() {My.Resources.str_Index_of_Refraction, My.Resources.str_Splice_Loss_Threshold, My.Resources.str_Reflection_Loss_Threshold, My.Resources.str_End_of_Fiber_Detection_Threshold}
        Setup = New My_Table_Setup_Class(Header_Style, Even_Style, DefaultCellStyle, Tables(1).settings.Right + CellHeight, TableTop, ColumnWidths.Length, Texts.Length, ColumnWidths, RowHeights)
        Tables(2) = New My_Table_Class(Setup)
        Tables(2).SetHeaderText(My.Resources.str_Test_Settings)
        Tables(2).SetColumnTexts(0, Texts)

        ' Tables are packed before the cell links are taken, so the links point at cells that are
        ' already laid out.
        AutoSize()

        ' Value cells are at cells(1)(row), next to the labels set at column 0. The row order
        ' follows the Texts arrays, so SpanLossLimit is row 2 and SpanAtt is row 3, and Duration
        ' sits beside the Averages label.
        Cells.SpanLength = Tables(0).cells(1)(0)
        Cells.SpanLoss = Tables(0).cells(1)(1)
        Cells.SpanAtt = Tables(0).cells(1)(3)
        Cells.SpanLossLimit = Tables(0).cells(1)(2)
        Cells.SystemORL = Tables(0).cells(1)(4)
        Cells.PassFail = Tables(0).cells(1)(5)
        Cells.Wavelength = Tables(1).cells(1)(0)
        Cells.Range = Tables(1).cells(1)(1)
        Cells.PulseWidth = Tables(1).cells(1)(2)
        Cells.Duration = Tables(1).cells(1)(3)
        Cells.Resolution = Tables(1).cells(1)(4)
        Cells.DataPoints = Tables(1).cells(1)(5)
        Cells.IOR = Tables(2).cells(1)(0)
        Cells.SpliceDetThresh = Tables(2).cells(1)(1)
        Cells.ReflectionDetThresh = Tables(2).cells(1)(2)
        Cells.EOFDetThresh = Tables(2).cells(1)(3)

    End Sub
    ''' <summary>
    ''' Draws the three tables with the caller's PaintEventArgs, first to last.
    ''' </summary>
    Public Sub Paint(sender As Object, e As PaintEventArgs)
        Tables(0).Draw(e)
        Tables(1).Draw(e)
        Tables(2).Draw(e)
    End Sub
    ''' <summary>
    ''' Every value change on the tab goes through here. Because t is a String, callers passing
    ''' numbers such as IOR or a point count rely on VB's implicit conversion.
    ''' </summary>
    Public Sub UpdateCell(ByRef cell As My_Table_Cell_Class, t As String)
        cell.text = t
        ' The rectangle is invalidated before AutoSize runs, so it is the cell's area as it was
        ' before any resize.
        frmMain.Tab_Summary.Invalidate(cell.rect_Print)
        AutoSize()
    End Sub
    ''' <summary>
    ''' Each table's left edge depends on the previous table's Right after that table has been
    ''' sized. This order therefore has to stay 0, 1, 2. For example, a first table ending at x=230
    ''' puts the second table at 245.
    ''' </summary>
    Public Sub AutoSize()
        Tables(0).AutoSize(TableLeft, TableTop)
        Tables(1).AutoSize(Tables(0).settings.Right + Margin, TableTop)
        Tables(2).AutoSize(Tables(1).settings.Right + Margin, TableTop)
    End Sub
    ''' <summary>
    ''' Fills the tab from the graph's primary trace, which may be Nothing.
    ''' </summary>
    Public Sub Refresh()
        UpdateFromTrace(frmMain.OTDR.Graph.PrimaryTrace)
    End Sub
    ''' <summary>
    ''' Writes every summary value for trace t. As a side effect it also sets t.Link.LengthPass,
    ''' LossPass and AttPass. Limits come from the test standard if there is one, otherwise from
    ''' trend data if TrendFile is set, otherwise from the trace's own thresholds.
    ''' </summary>
    Public Sub UpdateFromTrace(ByRef t As OTDR_Trace_Class)
        Dim t_length As Object
        Dim t_att As Double
        Dim totalSpanLoss As Double = 0
        Dim connSpanLoss As Double = 0
        Dim numSpans As Integer = 0
        Dim numConns As Integer = 0

        ' With no trace, all sixteen value cells are blanked. The tab is then redrawn at once and
        ' the method stops here.
        If t Is Nothing Then
            UpdateCell(Cells.DataPoints, "")
            UpdateCell(Cells.Duration, "")
            UpdateCell(Cells.EOFDetThresh, "")
            UpdateCell(Cells.IOR, "")
            UpdateCell(Cells.SpanLossLimit, "")
            UpdateCell(Cells.PulseWidth, "")
            UpdateCell(Cells.Range, "")
            UpdateCell(Cells.ReflectionDetThresh, "")
            UpdateCell(Cells.Resolution, "")
            UpdateCell(Cells.SpanLength, "")
            UpdateCell(Cells.SpanLoss, "")
            UpdateCell(Cells.SpanAtt, "")
            UpdateCell(Cells.SpliceDetThresh, "")
            UpdateCell(Cells.SystemORL, "")
            UpdateCell(Cells.Wavelength, "")
            UpdateCell(Cells.PassFail, "")
            frmMain.Tab_Summary.Refresh()
            Return
        End If

        'Test Results
        t.Link.LengthPass = True
        ' The style is reset before each check, so red text from an earlier trace does not carry
        ' over.
        Cells.SpanLength.style = DefaultCellStyle
        ' Span length leaves out the launch section. For example, a 5.250 km link distance with a
        ' 0.250 km launch point gives 5.000 km.
        t_length = t.Link.DistanceInKilometers - t.GetLaunchLocationInKm()
        ' The stored length stays in kilometres and is converted only for display in the current
        ' unit. The limit checks below compare the kilometre value.
        UpdateCell(Cells.SpanLength, UoM.Convert_FromKilometers_ToCurrent(t_length).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent()))

        'Determine Length Pass
        If Not IsNothing(t.TestStandard) Then 'if Test Standard then max length
            ' A length limit is applied only when the standard enables it. A length exactly equal
            ' to the limit passes.
            If t.TestStandard.maxLength.Enabled Then
                If t_length > t.TestStandard.maxLength.Value Then
                    Cells.SpanLength.style = RedFontCellStyle
                    t.Link.LengthPass = False
                End If
            End If
        ElseIf t.TrendData.TrendFile Then   'if trend data then max length
            If t.TrendData.LengthEnabled Then
                If t_length > t.TrendData.LengthMax Then
                    Cells.SpanLength.style = RedFontCellStyle
                    t.Link.LengthPass = False
                End If
            End If
        End If
        t.Link.LossPass = True
        ' The limit cell is cleared first, so it stays blank when no limit applies to this trace.
        UpdateCell(Cells.SpanLossLimit, "")
        Cells.SpanLoss.style = DefaultCellStyle
        UpdateCell(Cells.SpanLoss, t.Link.Loss.ToString("f2") & " dB")
        'Determine Link Loss Pass
        If Not IsNothing(t.TestStandard) Then 'if Test Standard then calc'd loss budget
            ' Under a test standard, a nonzero calculated loss budget takes priority. The
            ' per-wavelength limits are used only when that budget is 0.
            If t.Thresholds.CalculatedLossBudget <> 0 Then
                UpdateCell(Cells.SpanLossLimit, t.Thresholds.CalculatedLossBudget.ToString("f2") & " dB")
                If t.Link.Loss > t.Thresholds.CalculatedLossBudget Then
                    t.Link.LossPass = False
                    Cells.SpanLoss.style = RedFontCellStyle
                End If
            Else 'the other thresholds of test standard
                ' The wavelength must match one of the listed picometre values exactly. For
                ' example, a 1310 nm trace (1310000 pm) with a 1.50 dB limit and a 2.10 dB loss
                ' shows 1.50 dB and turns red. Any other wavelength gets no loss limit.
                If t.WavelengthInPicometers = 850000 Then
                    If t.TestStandard.maxLinkLossAt850.Enabled Then
                        UpdateCell(Cells.SpanLossLimit, t.TestStandard.maxLinkLossAt850.Value.ToString("f2") & " dB")
                        If t.Link.Loss > t.TestStandard.maxLinkLossAt850.Value Then
                            t.Link.LossPass = False
                            Cells.SpanLoss.style = RedFontCellStyle
                        End If
                    End If
                ElseIf t.WavelengthInPicometers = 1300000 Then
                    If t.TestStandard.maxLinkLossAt1300.Enabled Then
                        UpdateCell(Cells.SpanLossLimit, t.TestStandard.maxLinkLossAt1300.Value.ToString("f2") & " dB")
                        If t.Link.Loss > t.TestStandard.maxLinkLossAt1300.Value Then
                            t.Link.LossPass = False
                            Cells.SpanLoss.style = RedFontCellStyle
                        End If
                    End If
                ElseIf t.WavelengthInPicometers = 1310000 Then
                    If t.TestStandard.maxLinkLossAt1310.Enabled Then
                        UpdateCell(Cells.SpanLossLimit, t.TestStandard.maxLinkLossAt1310.Value.ToString("f2") & " dB")
                        If t.Link.Loss > t.TestStandard.maxLinkLossAt1310.Value Then
                            t.Link.LossPass = False
                            Cells.SpanLoss.style = RedFontCellStyle
                        End If
                    End If
                ElseIf t.WavelengthInPicometers = 1490000 Then
                    If t.TestStandard.maxLinkLossAt1490.Enabled Then
                        UpdateCell(Cells.SpanLossLimit, t.TestStandard.maxLinkLossAt1490.Value.ToString("f2") & " dB")
                        If t.Link.Loss > t.TestStandard.maxLinkLossAt1490.Value Then
                            t.Link.LossPass = False
                            Cells.SpanLoss.style = RedFontCellStyle
                        End If
                    End If
                ElseIf t.WavelengthInPicometers = 1550000 Then
                    If t.TestStandard.maxLinkLossAt1550.Enabled Then
                        UpdateCell(Cells.SpanLossLimit, t.TestStandard.maxLinkLossAt1550.Value.ToString("f2") & " dB")
                        If t.Link.Loss > t.TestStandard.maxLinkLossAt1550.Value Then
                            t.Link.LossPass = False
                            Cells.SpanLoss.style = RedFontCellStyle
                        End If
                    End If
                ElseIf t.WavelengthInPicometers = 1625000 Then
                    If t.TestStandard.maxLinkLossAt1625.Enabled Then
                        UpdateCell(Cells.SpanLossLimit, t.TestStandard.maxLinkLossAt1625.Value.ToString("f2") & " dB")
                        If t.Link.Loss > t.TestStandard.maxLinkLossAt1625.Value Then
                            t.Link.LossPass = False
                            Cells.SpanLoss.style = RedFontCellStyle
                        End If
                    End If
                End If
            End If
        ElseIf t.TrendData.TrendFile Then 'if trend file then link loss max
            ' A trend file uses its own link loss maximum when enabled. Otherwise it falls back to
            ' a nonzero calculated loss budget.
            If t.TrendData.LinkLossEnabled Then
                UpdateCell(Cells.SpanLossLimit, t.TrendData.LinkLossMax.ToString("f2") & " dB")
                If t.Link.Loss > t.TrendData.LinkLossMax Then
                    t.Link.LossPass = False
                    Cells.SpanLoss.style = RedFontCellStyle
                End If
            Else
                If t.Thresholds.CalculatedLossBudget <> 0 Then
                    UpdateCell(Cells.SpanLossLimit, t.Thresholds.CalculatedLossBudget.ToString("f2") & " dB")
                    If t.Link.Loss > t.Thresholds.CalculatedLossBudget Then
                        t.Link.LossPass = False
                        Cells.SpanLoss.style = RedFontCellStyle
                    End If
                End If
            End If
        Else                            'normal
            ' Without a standard or trend data, a limit is applied only if the trace's own
            ' LinkLoss threshold is both enabled and valid.
            If t.Thresholds.LinkLoss.Enabled And t.Thresholds.LinkLoss.Valid Then
                UpdateCell(Cells.SpanLossLimit, t.Thresholds.LinkLoss.Value.ToString("f2") & " dB")
                If t.Link.Loss > t.Thresholds.LinkLoss.Value Then
                    t.Link.LossPass = False
                    Cells.SpanLoss.style = RedFontCellStyle
                End If
            End If
        End If

        t.Link.AttPass = True
        Cells.SpanAtt.style = DefaultCellStyle
        ' Attenuation is total loss over span length in kilometres. For example, 2.0 dB over 5.0
        ' km gives 0.400 dB/Km. Because the division is floating-point, a zero length gives
        ' Infinity or NaN instead of throwing.
        t_att = t.Link.Loss / t_length
        UpdateCell(Cells.SpanAtt, t_att.ToString("f3") & " dB/Km")

        For Each e As OTDR_Event_Class In t.Events.Collection
            If e.Flags.EOF Then Continue For
            If e.Loss <> 0 Then
                totalSpanLoss += e.Loss
                numSpans += 1
                If Not e.Flags.Reflective Then
                    connSpanLoss += e.Loss
                    numConns += 1
                End If
            End If
        Next

        Cells.SystemORL.style = DefaultCellStyle
        ' An ORL of exactly 0 is shown as N/A and is never compared with a limit.
        If t.Link.ORL = 0 Then
            UpdateCell(Cells.SystemORL, "N/A")
            Cells.SystemORL.style = DefaultCellStyle
        ElseIf Not IsNothing(t.TestStandard) Then 'if Test Standard
            UpdateCell(Cells.SystemORL, t.Link.ORL.ToString("f3") & " dB")
        ElseIf t.TrendData.TrendFile Then   'if trend file then max system orl is it's own
            UpdateCell(Cells.SystemORL, t.Link.ORL.ToString("f3") & " dB")
            If t.TrendData.SystemORLEnabled Then
                ' Here a value below the maximum is marked red. For example, 27.000 dB against a
                ' 30 dB setting fails. Under a test standard, ORL is shown but not checked.
                If t.Link.ORL < t.TrendData.SystemORLMax Then
                    Cells.SystemORL.style = RedFontCellStyle
                End If
            End If
        Else                                'Normal
            UpdateCell(Cells.SystemORL, t.Link.ORL.ToString("f3") & " dB")
            If t.Thresholds.SystemORL.Valid And t.Thresholds.SystemORL.Enabled And t.Link.ORL < t.Thresholds.SystemORL.Value Then Cells.SystemORL.style = RedFontCellStyle
        End If

        'Test Parameters
        If isStandardWavelength(t.WavelengthInPicometers) Then
            ' The first label of the parameters table is rewritten on each call. This puts back
            ' Wavelength after a trace whose wavelength needed the Channel label.
            UpdateCell(Cells.Wavelength, t.WavelengthString)
            Dim txt() As String = New String() {My.Resources.str_Wavelength, My.Resources.str_Range, My.Resources.str_Pulse_Width, My.Resources.str_Averages, My.Resources.str_Resolution, My.Resources.str_Data_Points}
            Tables(1).SetColumnTexts(0, txt)
        Else
            ' For a wavelength that is not standard, the cell shows the channel name followed by
            ' the wavelength string in parentheses.
            Dim str As String = DWDMWavelengthInPicometersToChannelAsString(t.WavelengthInPicometers)
            str &= " (" & t.WavelengthString & ")"
            UpdateCell(Cells.Wavelength, str)
            Dim txt() As String = New String() {My.Resources.str_Channel, My.Resources.str_Range, My.Resources.str_Pulse_Width, My.Resources.str_Averages, My.Resources.str_Resolution, My.Resources.str_Data_Points}
            Tables(1).SetColumnTexts(0, txt)
        End If
        UpdateCell(Cells.Range, t.RangeString)
        UpdateCell(Cells.PulseWidth, t.PulseWidthString)
        ' The Duration cell sits on the Averages row and shows the trace's current average count.
        UpdateCell(Cells.Duration, t.CurrentAverage)
        UpdateCell(Cells.Resolution, t.MetersPerPoint.ToString("f2") & "m/pt")
        UpdateCell(Cells.DataPoints, t.ZedGraph.PointList.Count)

        'Test Settings
        UpdateCell(Cells.IOR, t.IOR)
        ' Splice and reflection thresholds follow the same standard, trend, normal order as the
        ' loss limits. A disabled or invalid setting shows N/A.
        If Not IsNothing(t.TestStandard) Then   'if test standard
            If t.TestStandard.maxSpliceLoss.Enabled Then
                UpdateCell(Cells.SpliceDetThresh, t.TestStandard.maxSpliceLoss.Value.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.SpliceDetThresh, "N/A")
            End If
            If t.TestStandard.maxConnectorLoss.Enabled Then
                UpdateCell(Cells.ReflectionDetThresh, t.TestStandard.maxConnectorLoss.Value.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.ReflectionDetThresh, "N/A")
            End If
        ElseIf t.TrendData.TrendFile Then   'if trend file
            If t.TrendData.SpliceLossEnabled Then
                UpdateCell(Cells.SpliceDetThresh, t.TrendData.SpliceLossMax.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.SpliceDetThresh, "N/A")
            End If
            If t.TrendData.ConnectorLossEnabled Then
                UpdateCell(Cells.ReflectionDetThresh, t.TrendData.ConnectorLossMax.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.ReflectionDetThresh, "N/A")
            End If
        Else                                'normal
            If t.Thresholds.SpliceLoss.Valid Then
                UpdateCell(Cells.SpliceDetThresh, t.Thresholds.SpliceLoss.Value.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.SpliceDetThresh, "N/A")
            End If
            If t.Thresholds.ConnectorLoss.Valid Then
                UpdateCell(Cells.ReflectionDetThresh, t.Thresholds.ConnectorLoss.Value.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.ReflectionDetThresh, "N/A")
            End If
        End If
        ' The end-of-fiber threshold always comes from the trace's own thresholds, whichever
        ' source supplied the other limits.
        If t.Thresholds.EOF.Valid Then
            UpdateCell(Cells.EOFDetThresh, t.Thresholds.EOF.Value.ToString("f2") & " dB")
        Else
            UpdateCell(Cells.EOFDetThresh, "N/A")
        End If
        ' The trace's Pass value is read as it is and not recomputed here. The fail text invites a
        ' click, which MouseClick handles.
        If t.Pass Then
            Cells.PassFail.style = DefaultCellStyle
            UpdateCell(Cells.PassFail, My.Resources.str_Pass)
        Else
            Cells.PassFail.style = RedFontCellStyle
            UpdateCell(Cells.PassFail, My.Resources.str_Fail_click_me)
        End If
        ' Refresh repaints the tab at once, covering all the areas invalidated by the UpdateCell
        ' calls above.
        frmMain.Tab_Summary.Refresh()
    End Sub
    ''' <summary>
    ''' Any click inside the first table's rectangle counts, not only a click on the pass/fail cell.
    ''' </summary>
    Public Sub MouseClick(sender As Object, e As MouseEventArgs)
        If Tables(0).rect.Contains(e.X, e.Y) Then
            If Not IsNothing(frmMain.OTDR.Graph.PrimaryTrace) Then
                Dim Passed As Boolean, FailReason As String
                ' Pass/fail is recomputed before it is read, so the message reflects the trace's
                ' current state and not the value last shown.
                frmMain.OTDR.Graph.PrimaryTrace.DeterminePassFail()
                Passed = frmMain.OTDR.Graph.PrimaryTrace.Pass
                FailReason = frmMain.OTDR.Graph.PrimaryTrace.FailReason
                ' A message appears only when the trace fails and a reason string is present. A
                ' passing trace gives no feedback.
                If Not Passed And FailReason <> "" Then
                    MessageBox.Show(frmMain.OTDR.Graph.PrimaryTrace.FailReason, "Reasons for failure", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
    End Sub
End Class
