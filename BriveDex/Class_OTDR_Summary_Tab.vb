''' <summary>
''' Builds three side-by-side tables of trace results, test parameters and test settings for the
''' main form's summary tab, and fills their value column from an OTDR trace. The constructor
''' creates the tables, lays them out and stores links to their value cells in Cells.
''' UpdateFromTrace writes each cell through UpdateCell, which invalidates that cell and re-lays out
''' all tables, and it ends with a full refresh of the tab. Paint draws the tables from the tab's
''' paint arguments. MouseClick recomputes pass/fail when the results table is clicked and lists any
''' failure reasons.
''' </summary>
Public Class Class_OTDR_Summary_Tab

#Region "init retrieval"
    ''' <summary>
    ''' Only indices 0 to 2 are filled and drawn; the layout and click code rely on their order:
    ''' results, parameters, settings.
    ''' </summary>
    Public Tables(3) As My_Table_Class
    Private TableLeft As Integer
    Private TableTop As Integer
    ''' <summary>
    ''' Horizontal gap in pixels that AutoSize puts between neighbouring tables.
    ''' </summary>
    Private Margin As Integer
    ''' <summary>
    ''' Shared style objects: UpdateFromTrace swaps a value cell between these two to show a plain
    ''' or a red (out of limit) value.
    ''' </summary>
    Private DefaultCellStyle As My_Table_Cell_Style_Class
    Private RedFontCellStyle As My_Table_Cell_Style_Class

    ''' <summary>
    ''' Creates the three tables with their row labels in column 0, runs an initial layout, and then
    ''' links the value cells. Cells stays unset until this finishes.
    ''' </summary>
    Public Sub New()
        Dim headerFlag As Font = New Font("Segoe UI", 10, FontStyle.Bold, GraphicsUnit.Point)
        Dim regularFlag As Font = New Font("Segoe UI", 10, FontStyle.Regular, GraphicsUnit.Point)

        Dim sfRight As New StringFormat
        sfRight.Alignment = StringAlignment.Near
        sfRight.LineAlignment = StringAlignment.Center

        Dim sfCenter As New StringFormat
        sfCenter.Alignment = StringAlignment.Center
        sfCenter.LineAlignment = StringAlignment.Center

        Dim grayBrush As New SolidBrush(Color.FromArgb(255, 220, 220, 220))
        Dim darkgrayBrush As New SolidBrush(Color.FromArgb(255, 200, 200, 200))
        Dim whiteBrush As New SolidBrush(Color.White)

        'Standard table style
        Dim headerStyle As New My_Table_Cell_Style_Class(grayBrush, headerFlag, sfCenter)
        Dim dataStyle As New My_Table_Cell_Style_Class(darkgrayBrush, regularFlag, sfRight)

        Dim TemplateLayout As My_Table_Setup_Class
        Dim colWidth() As Integer
        Dim colHeights() As Integer
        Dim texts() As String

        'set up default styles
        DefaultCellStyle = New My_Table_Cell_Style_Class(whiteBrush, regularFlag, sfRight)
        DefaultCellStyle.leftMargin = 4

        RedFontCellStyle = New My_Table_Cell_Style_Class(whiteBrush, regularFlag, sfRight)
        RedFontCellStyle.foreColor = Brushes.Red
        RedFontCellStyle.leftMargin = 4

        TableLeft = 15
        TableTop = 15
        Margin = 15
        ' Row height in pixels, also used as the starting gap between tables until AutoSize runs.
        Dim defaultH As Integer = 19

        colWidth = New Integer() {100, 100}
        ' colHeights holds one entry more than texts, both here and for the other two tables; keep
        ' that relationship when adding or removing a row.
        colHeights = New Integer() {defaultH, defaultH, defaultH, defaultH, defaultH, defaultH, defaultH}
        texts = New String() {My.Resources.str_Span_Length, My.Resources.str_Span_Loss, My.Resources.str_Span_Loss_Limit, My.Resources.str_2_point_Att, My.Resources.str_System_ORL, My.Resources.str_Pass_Fail}

        ' Each later table starts to the right of the previous one's settings.Right, so the tables
        ' must be built in this order.
        TemplateLayout = New My_Table_Setup_Class(headerStyle, dataStyle, DefaultCellStyle, TableLeft, TableTop, colWidth.Length, texts.Length, colWidth, colHeights)

        Tables(0) = New My_Table_Class(TemplateLayout)
        Tables(0).SetHeaderText(My.Resources.str_Test_Results)
        Tables(0).SetColumnTexts(0, texts)

        colWidth = New Integer() {75, 100}
        colHeights = New Integer() {defaultH, defaultH, defaultH, defaultH, defaultH, defaultH, defaultH}
        texts = New String() {My.Resources.str_Wavelength, My.Resources.str_Range, My.Resources.str_Pulse_Width, My.Resources.str_Averages, My.Resources.str_Resolution, My.Resources.str_Data_Points}

        TemplateLayout = New My_Table_Setup_Class(headerStyle, dataStyle, DefaultCellStyle, Tables(0).settings.Right + defaultH, TableTop, colWidth.Length, texts.Length, colWidth, colHeights)

        Tables(1) = New My_Table_Class(TemplateLayout)
        Tables(1).SetHeaderText(My.Resources.str_Test_Parameters)
        Tables(1).SetColumnTexts(0, texts)

        colWidth = New Integer() {150, 100}
        colHeights = New Integer() {defaultH, defaultH, defaultH, defaultH, defaultH}
        texts = New String() {My.Resources.str_Index_of_Refraction, My.Resources.str_Splice_Loss_Threshold, My.Resources.str_Reflection_Loss_Threshold, My.Resources.str_End_of_Fiber_Detection_Threshold}

        TemplateLayout = New My_Table_Setup_Class(headerStyle, dataStyle, DefaultCellStyle, Tables(1).settings.Right + defaultH, TableTop, colWidth.Length, texts.Length, colWidth, colHeights)

        Tables(2) = New My_Table_Class(TemplateLayout)
        Tables(2).SetHeaderText(My.Resources.str_Test_Settings)
        Tables(2).SetColumnTexts(0, texts)

        ' Re-lays out the tables using TableLeft, TableTop and Margin, so the gaps become 15
        ' pixels instead of the 19 used above.
        AutoSize()

        'Set up quick select cells
        Cells.SpanLength = Tables(0).cells(1)(0)
        Cells.SpanLoss = Tables(0).cells(1)(1)
        Cells.SpanAtt = Tables(0).cells(1)(3)
        Cells.SpanLossLimit = Tables(0).cells(1)(2)
        Cells.SystemORL = Tables(0).cells(1)(4)
        Cells.PassFail = Tables(0).cells(1)(5)

        Cells.Wavelength = Tables(1).cells(1)(0)
        Cells.Range = Tables(1).cells(1)(1)
        Cells.PulseWidth = Tables(1).cells(1)(2)
        ' Duration is linked to the Averages row, and UpdateFromTrace fills it with the trace's
        ' current average.
        Cells.Duration = Tables(1).cells(1)(3)
        Cells.Resolution = Tables(1).cells(1)(4)
        Cells.DataPoints = Tables(1).cells(1)(5)

        Cells.IOR = Tables(2).cells(1)(0)
        Cells.SpliceDetThresh = Tables(2).cells(1)(1)
        Cells.ReflectionDetThresh = Tables(2).cells(1)(2)
        Cells.EOFDetThresh = Tables(2).cells(1)(3)

    End Sub
#End Region

#Region "paint"
    ''' <summary>
    ''' Drawing order matters only if tables overlap, which AutoSize's spacing is meant to prevent.
    ''' </summary>
    Public Sub Paint(sender As Object, e As PaintEventArgs)
        Tables(0).Draw(e)
        Tables(1).Draw(e)
        Tables(2).Draw(e)
    End Sub
#End Region

#Region "update cells"
    ''' <summary>
    ''' Every value change goes through here, so the tab repaints the cell and the layout stays
    ''' fitted to the new text.
    ''' </summary>
    Public Sub UpdateCell(ByRef cell As My_Table_Cell_Class, t As String)

        cell.text = t

        ' Only the cell's print rectangle is invalidated here; the table's size and neighbours are
        ' recalculated by the AutoSize call that follows.
        frmMain.Tab_Summary.Invalidate(cell.rect_Print)

        AutoSize()

    End Sub
    ''' <summary>
    ''' Left to right: each table is placed Margin pixels past the right edge of the one before it,
    ''' so a wider value in table 0 pushes tables 1 and 2 right.
    ''' </summary>
    Public Sub AutoSize()
        Tables(0).AutoSize(TableLeft, TableTop)
        Tables(1).AutoSize(Tables(0).settings.Right + Margin, TableTop)
        Tables(2).AutoSize(Tables(1).settings.Right + Margin, TableTop)
    End Sub

    ''' <summary>
    ''' Redraws the summary from the graph's primary trace; when there is none, every value cell is
    ''' blanked.
    ''' </summary>
    Public Sub Refresh()
        UpdateFromTrace(frmMain.OTDR.Graph.PrimaryTrace)
    End Sub

    ''' <summary>
    ''' Direct references to the value cells, so update code can use them without indexing into the
    ''' tables.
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

    Public Cells As CellQuickLinks
#End Region

#Region "update object"
    ''' <summary>
    ''' Writes every value cell from the trace and sets its plain or red style. Limits come first
    ''' from the trace's test standard, then from trend data when it is a trend file, and otherwise
    ''' from the trace's own thresholds. It also stores the length and loss verdicts in t.Link.
    ''' </summary>
    Public Sub UpdateFromTrace(ByRef t As OTDR_Trace_Class)
        ' With no trace, all 16 value cells are set to empty text; their styles are left as they
        ' were.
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


            'Invalidate measurements tab
            frmMain.Tab_Summary.Refresh()


        Else
            ' Verdicts and styles are reset before each check because the cells and the link keep
            ' their state from the previous call.
            t.Link.LengthPass = True
            Cells.SpanLength.style = DefaultCellStyle

            'Set the span length
            Dim span As Object
            ' The span is measured from the launch location, and both values are in kilometres: a
            ' 5.2 km link with a 0.2 km launch location gives 5.000 km before unit conversion.
            span = t.Link.DistanceInKilometers - t.GetLaunchLocationInKm
            UpdateCell(Cells.SpanLength, UoM.Convert_FromKilometers_ToCurrent(span).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent()))

            'Check if span is too long
            If Not t.TestStandard Is Nothing Then
                If t.TestStandard.maxLength.Enabled Then
                    ' The limit is compared with the span in kilometres, not with the converted
                    ' value shown in the cell. With no test standard and no trend file, length is
                    ' not checked.
                    If span > t.TestStandard.maxLength.Value Then
                        Cells.SpanLength.style = RedFontCellStyle
                        t.Link.LengthPass = False
                    End If
                End If
            ElseIf t.TrendData.TrendFile Then
                If t.TrendData.LengthEnabled Then
                    If span > t.TrendData.LengthMax Then
                        Cells.SpanLength.style = RedFontCellStyle
                        t.Link.LengthPass = False
                    End If
                End If
            End If

            'Set total span loss
            t.Link.LossPass = True
            Cells.SpanLoss.style = DefaultCellStyle
            ' The limit cell is cleared first, so it stays empty whenever no rule below supplies a
            ' limit.
            UpdateCell(Cells.SpanLoss, t.Link.Loss.ToString("f2") & " dB")
            UpdateCell(Cells.SpanLossLimit, "")

            'Set total span loss limit
            If Not t.TestStandard Is Nothing Then 'check against test standard


                ' A nonzero calculated loss budget takes priority over the per-wavelength limits
                ' of the test standard.
                If t.Thresholds.CalculatedLossBudget <> 0 Then
                    UpdateCell(Cells.SpanLossLimit, t.Thresholds.CalculatedLossBudget.ToString("f2") & " dB")
                    If t.Link.Loss > t.Thresholds.CalculatedLossBudget Then
                        t.Link.LossPass = False
                        Cells.SpanLoss.style = RedFontCellStyle
                    End If
                Else 'no x-calculated-loss-budget is set. 
                    ' Wavelengths are matched exactly in picometres (850000 is 850 nm). A
                    ' wavelength not in this list gets no limit, and LossPass stays True.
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

            ElseIf t.TrendData.TrendFile Then 'check against trend data

                ' For trend files, the trend's own link loss maximum is used first, and the
                ' calculated loss budget only when that maximum is disabled.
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

            Else 'check against trace thresholds
                ' The limit applies only when it is both enabled and valid; And evaluates both
                ' sides.
                If t.Thresholds.LinkLoss.Enabled And t.Thresholds.LinkLoss.Valid Then
                    UpdateCell(Cells.SpanLossLimit, t.Thresholds.LinkLoss.Value.ToString("f2") & " dB")
                    If t.Link.Loss > t.Thresholds.LinkLoss.Value Then
                        t.Link.LossPass = False
                        Cells.SpanLoss.style = RedFontCellStyle
                    End If
                End If
            End If

            'Set Total 2 point att
            t.Link.AttPass = True
            Cells.SpanAtt.style = DefaultCellStyle
            Dim att As Double
            ' Attenuation is the loss divided by the span in kilometres; for example, 1.5 dB over
            ' 5 km gives 0.300 dB/Km.
            att = t.Link.Loss / span
            UpdateCell(Cells.SpanAtt, att.ToString("f3") & " dB/Km")

            Dim systemLoss As Double
            Dim systemNonRefLoss As Double

            Dim systemEvents As Integer
            Dim systemNonRefEvents As Integer
            For Each ev As OTDR_Event_Class In t.Events.Collection
                If ev.Flags.EOF Then

                ElseIf ev.Loss <> 0 Then
                    systemLoss += ev.Loss
                    systemEvents = systemEvents + 1
                    If Not ev.Flags.Reflective Then
                        systemNonRefLoss += ev.Loss
                        systemNonRefEvents = systemNonRefEvents + 1
                    End If
                End If
            Next

            'Set total ORL
            Cells.SystemORL.style = DefaultCellStyle
            ' An ORL of 0 is shown as N/A. Otherwise ORL is shown with a red style when it is
            ' below the trend or threshold value. No ORL check is made under a test standard, and
            ' ORL does not set any link verdict here.
            If t.Link.ORL = 0 Then
                UpdateCell(Cells.SystemORL, "N/A")
                Cells.SystemORL.style = DefaultCellStyle
            Else
                If Not t.TestStandard Is Nothing Then
                    UpdateCell(Cells.SystemORL, t.Link.ORL.ToString("f3") & " dB")
                ElseIf t.TrendData.TrendFile Then
                    UpdateCell(Cells.SystemORL, t.Link.ORL.ToString("f3") & " dB")
                    If t.TrendData.SystemORLEnabled Then
                        If t.Link.ORL < t.TrendData.SystemORLMax Then
                            Cells.SystemORL.style = RedFontCellStyle
                        End If
                    End If
                Else
                    UpdateCell(Cells.SystemORL, t.Link.ORL.ToString("f3") & " dB")
                    If t.Thresholds.SystemORL.Valid And t.Thresholds.SystemORL.Enabled And t.Link.ORL < t.Thresholds.SystemORL.Value Then
                        Cells.SystemORL.style = RedFontCellStyle
                    End If
                End If
            End If

            ' The label of the first row is rewritten on each update, so switching between a
            ' standard wavelength and a channel always shows the matching label.
            If Util.isStandardWavelength(t.WavelengthInPicometers) Then
                UpdateCell(Cells.Wavelength, t.WavelengthString)
                Dim texts() As String = New String() {My.Resources.str_Wavelength, My.Resources.str_Range, My.Resources.str_Pulse_Width, My.Resources.str_Averages, My.Resources.str_Resolution, My.Resources.str_Data_Points}
                Tables(1).SetColumnTexts(0, texts)
            Else
                ' For other wavelengths, the cell shows the channel and then the wavelength in
                ' parentheses.
                Dim s As String = Util.DWDMWavelengthInPicometersToChannelAsString(t.WavelengthInPicometers)
                s = s & " (" & t.WavelengthString & ")"
                UpdateCell(Cells.Wavelength, s)
                Dim texts() As String = New String() {My.Resources.str_Channel, My.Resources.str_Range, My.Resources.str_Pulse_Width, My.Resources.str_Averages, My.Resources.str_Resolution, My.Resources.str_Data_Points}
                Tables(1).SetColumnTexts(0, texts)
            End If


            UpdateCell(Cells.Range, t.RangeString)
            UpdateCell(Cells.PulseWidth, t.PulseWidthString)
            UpdateCell(Cells.Duration, t.CurrentAverage)
            UpdateCell(Cells.Resolution, t.MetersPerPoint.ToString("f2") & "m/pt")
            ' The point list must really be a List(Of PointPair) for this cast to succeed; the
            ' count is passed as the cell text.
            UpdateCell(Cells.DataPoints, CType(t.ZedGraph.PointList, List(Of ZedGraph.PointPair)).Count)

            'Test settings (Cells.ior, Cells.SpliceDetThresh, Cells.ReflectionDetThresh, Cells.EOFDetThresh)

            UpdateCell(Cells.IOR, t.IOR)
            ' Splice and connector limits follow the same test standard, trend, threshold order as
            ' the loss limit. The connector limit is shown in the reflection threshold cell.
            If Not t.TestStandard Is Nothing Then
                'grab from the trace's specific test standard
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
            ElseIf t.TrendData.TrendFile Then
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
            Else
                If (t.Thresholds.SpliceLoss.Valid) Then
                    UpdateCell(Cells.SpliceDetThresh, t.Thresholds.SpliceLoss.Value.ToString("f2") & " dB")
                Else
                    UpdateCell(Cells.SpliceDetThresh, "N/A")
                End If
                If (t.Thresholds.ConnectorLoss.Valid) Then
                    UpdateCell(Cells.ReflectionDetThresh, t.Thresholds.ConnectorLoss.Value.ToString("f2") & " dB")
                Else
                    UpdateCell(Cells.ReflectionDetThresh, "N/A")
                End If
            End If
            ' The end-of-fiber threshold always comes from the trace thresholds, whatever the
            ' limit source.
            If (t.Thresholds.EOF.Valid) Then
                UpdateCell(Cells.EOFDetThresh, t.Thresholds.EOF.Value.ToString("f2") & " dB")
            Else
                UpdateCell(Cells.EOFDetThresh, "N/A")
            End If

            ' The result shown is the trace's Pass value as it stands; it is not recomputed here
            ' from the verdicts set above.
            If t.Pass Then
                Cells.PassFail.style = DefaultCellStyle
                UpdateCell(Cells.PassFail, My.Resources.str_Pass)
            Else
                Cells.PassFail.style = RedFontCellStyle
                UpdateCell(Cells.PassFail, My.Resources.str_Fail_click_me)
            End If

            'Invalidate measurements tab
            frmMain.Tab_Summary.Refresh()
        End If
    End Sub
#End Region

#Region "click"
    ''' <summary>
    ''' A click anywhere in the results table counts, not only on the pass/fail cell.
    ''' </summary>
    Public Sub MouseClick(sender As Object, e As MouseEventArgs)
        If Tables(0).rect.Contains(e.X, e.Y) Then
            If frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then
                Exit Sub
            End If
            ' Pass/fail is recomputed before Pass and FailReason are read, so the message reflects
            ' the trace's current state.
            frmMain.OTDR.Graph.PrimaryTrace.DeterminePassFail()
            Dim p As Boolean = frmMain.OTDR.Graph.PrimaryTrace.Pass
            Dim r As String = frmMain.OTDR.Graph.PrimaryTrace.FailReason
            ' The box appears only for a failed trace that has a nonempty reason; passing traces
            ' and failures without a reason do nothing.
            If Not p And (r <> "") Then
                MessageBox.Show(frmMain.OTDR.Graph.PrimaryTrace.FailReason, "Reasons for failure", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        'make sure that the pass/fail result pops up the failure reasons


    End Sub
#End Region

End Class
