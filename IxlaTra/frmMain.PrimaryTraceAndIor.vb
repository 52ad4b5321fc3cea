' Switches which loaded OTDR trace is primary and keeps the form's graph, overview map, cursors,
' unit buttons and tabs in step with it. It also lets the user edit the primary trace's IOR from a
' toolbar dropdown, and computes distance-based and splice-loss figures from the primary trace's
' points. ChangePrimaryTrace copies per-trace view state (cursors, splice-zone offsets, zoom, X
' offset) onto the shared OTDR.Graph. ChangeIOR saves and reloads the trace and then rebuilds both
' plots. The splice-loss methods read cursor splice-zone offsets and the SpliceSlopeAdjust field
' that ChangePrimaryTrace sets from the trace's wavelength, and several figures rest on the
' metres-per-point value taken from the second point's X.
Imports System.Data.SqlClient
Imports System.Math
Imports System.IO
Imports ZedGraph
Imports IxlaTra.UoM

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Public Methods"
#Region "Graphing"
    ''' <summary>
    ''' Does nothing when the trace or its FilePath is Nothing, since FilePath is the key that links
    ''' the trace to its curves and its file-list row. Otherwise the secondary trace is dropped and
    ''' the shared graph state is overwritten from values stored on the trace, so each trace reopens
    ''' with its own cursors and zoom.
    ''' </summary>
    Public Sub ChangePrimaryTrace(ByVal NewPrimaryTrace As OTDR_Trace_Class)
        If Not (NewPrimaryTrace Is Nothing OrElse NewPrimaryTrace.FilePath Is Nothing) Then
            OTDR.Graph.PrimaryTrace = NewPrimaryTrace
            OTDR.Graph.SecondaryTrace = Nothing
            ' ActiveCursor 0 selects cursor A; any other value selects cursor B, so exactly one
            ' cursor ends up active.
            If NewPrimaryTrace.ActiveCursor = 0 Then
                OTDR.Graph.Cursors(0).Active = True
                OTDR.Graph.Cursors(1).Active = False
            Else
                OTDR.Graph.Cursors(0).Active = False
                OTDR.Graph.Cursors(1).Active = True
            End If
            OTDR.Graph.Cursors(0).Index = NewPrimaryTrace.CursorAIndex
            OTDR.Graph.Cursors(1).Index = NewPrimaryTrace.CursorBIndex
            ' SpliceOffset is a flat array of eight: entries 0 to 3 belong to cursor A and 4 to 7
            ' to cursor B, each in the order zone 0 start, zone 0 end, zone 1 start, zone 1 end.
            OTDR.Graph.Cursors(0).SpliceZones(0).EndPoints(0).CursorOffset = NewPrimaryTrace.SpliceOffset(0)
            OTDR.Graph.Cursors(0).SpliceZones(0).EndPoints(1).CursorOffset = NewPrimaryTrace.SpliceOffset(1)
            OTDR.Graph.Cursors(0).SpliceZones(1).EndPoints(0).CursorOffset = NewPrimaryTrace.SpliceOffset(2)
            OTDR.Graph.Cursors(0).SpliceZones(1).EndPoints(1).CursorOffset = NewPrimaryTrace.SpliceOffset(3)
            OTDR.Graph.Cursors(1).SpliceZones(0).EndPoints(0).CursorOffset = NewPrimaryTrace.SpliceOffset(4)
            OTDR.Graph.Cursors(1).SpliceZones(0).EndPoints(1).CursorOffset = NewPrimaryTrace.SpliceOffset(5)
            OTDR.Graph.Cursors(1).SpliceZones(1).EndPoints(0).CursorOffset = NewPrimaryTrace.SpliceOffset(6)
            OTDR.Graph.Cursors(1).SpliceZones(1).EndPoints(1).CursorOffset = NewPrimaryTrace.SpliceOffset(7)
            OTDR.Graph.Zoom = NewPrimaryTrace.Zoom
            OTDR.Graph.ZoomY = NewPrimaryTrace.ZoomY

            TSB_IOR_Box.Text = OTDR.Graph.PrimaryTrace.IOR

            ' Rebuilds the curve list with the curve labelled by the primary trace's path first
            ' and the rest after it in their old order, as ZedGraph draws the first curve in the
            ' list on top. A copy is needed because the list is cleared before refilling.
            Dim NewList As New CurveList
            For Each C As CurveItem In (OTDR.Graph.GraphControl.GraphPane.CurveList)
                NewList.Add(C)
            Next
            OTDR.Graph.GraphControl.GraphPane.CurveList.Clear()
            For Each C As CurveItem In NewList
                If C.Label.Text = OTDR.Graph.PrimaryTrace.FilePath Then
                    OTDR.Graph.GraphControl.GraphPane.CurveList.Add(C)
                    ' Taken out of the copy so the loop that follows does not add it a second
                    ' time; leaving the loop at once stops the enumeration from going on over the
                    ' changed list.
                    NewList.Remove(C)
                    Exit For
                End If
            Next
            For Each C As CurveItem In NewList
                OTDR.Graph.GraphControl.GraphPane.CurveList.Add(C)
            Next
            NewList.Clear()
            ' Same reordering for the overview map, so its primary curve is also drawn in front.
            For Each C As CurveItem In OTDR.Map.GraphControl.GraphPane.CurveList
                NewList.Add(C)
            Next
            OTDR_Map.GraphPane.CurveList.Clear()
            For Each C As CurveItem In NewList
                If C.Label.Text = OTDR.Graph.PrimaryTrace.FilePath Then
                    OTDR.Map.GraphControl.GraphPane.CurveList.Add(C)
                    NewList.Remove(C)
                    Exit For
                End If
            Next
            For Each C As CurveItem In NewList
                OTDR_Map.GraphPane.CurveList.Add(C)
            Next

            CType(Me.OTDR.Graph.GraphControl.GraphPane.XAxis.Title, ZedGraph.Label).Text = Path.GetFileName(Me.OTDR.Graph.PrimaryTrace.FilePath)

            ' Picks the per-wavelength factor that CalculateSpliceLoss multiplies its slope
            ' correction by; 1550000 pm is 1550 nm. A wavelength not listed keeps whatever factor
            ' the previous primary trace set.
            Select Case NewPrimaryTrace.WavelengthInPicometers
                Case 850000
                    SpliceSlopeAdjust = 0.003
                Case 1300000
                    SpliceSlopeAdjust = 0.0007
                Case 1310000
                    SpliceSlopeAdjust = 0.00034
                Case 1490000
                    SpliceSlopeAdjust = 0.00022
                Case 1550000
                    SpliceSlopeAdjust = 0.0002
                Case 1625000
                    SpliceSlopeAdjust = 0.00022
                Case 1471000
                    SpliceSlopeAdjust = 0.00023
                Case 1491000
                    SpliceSlopeAdjust = 0.00022
                Case 1511000
                    SpliceSlopeAdjust = 0.00021
                Case 1531000
                    SpliceSlopeAdjust = 0.0002
                Case 1551000
                    SpliceSlopeAdjust = 0.0002
                Case 1571000
                    SpliceSlopeAdjust = 0.0002
                Case 1591000
                    SpliceSlopeAdjust = 0.00021
                Case 1611000
                    SpliceSlopeAdjust = 0.00021
            End Select
            If Path.GetExtension(OTDR.Graph.PrimaryTrace.FilePath).ToUpper = ".SOR" Then
                Dim sortestrace As New OTDR_Trace_Class
                sortestrace.FilePath = NewPrimaryTrace.FilePath
            End If


            ' Marks the new primary's row red; rows of other traces are not reset here.
            For Each Item As ListViewItem In Me.ListView_FileList.Items
                If Item.Name = NewPrimaryTrace.FilePath Then
                    Item.ForeColor = Color.Red
                End If
            Next

            ' All unit buttons are cleared first; KM and MT both map to kilometres. A unit string
            ' matching none of the cases leaves every button unchecked and the saved unit
            ' unchanged.
            TSB_Unit_Km.Checked = False
            TSB_Unit_Kf.Checked = False
            TSB_Unit_Mi.Checked = False
            If NewPrimaryTrace.DistanceUnit.ToUpper = "KM" Or NewPrimaryTrace.DistanceUnit.ToUpper = "MT" Then
                My.Settings.Units = Unit.KILOMETERS
                Me.TSB_Unit_Km.Checked = True
            ElseIf NewPrimaryTrace.DistanceUnit.ToUpper = "KF" Then
                My.Settings.Units = Unit.KILOFEET
                Me.TSB_Unit_Kf.Checked = True
            ElseIf NewPrimaryTrace.DistanceUnit.ToUpper = "FT" Then
                My.Settings.Units = Unit.FEET
                Me.TSB_Unit_Kf.Checked = True
            ElseIf NewPrimaryTrace.DistanceUnit.ToUpper = "MI" Then
                My.Settings.Units = Unit.MILES
                Me.TSB_Unit_Mi.Checked = True
            End If

            ' The scroll bar runs over point indices, so its maximum is the point count.
            HScrollBar1.Maximum = NewPrimaryTrace.ZedGraph.PointList.Count
            ' The X axis starts at minus the trace's user offset, and the map copies that minimum
            ' so both views line up.
            OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min = -NewPrimaryTrace.UserOffset
            OTDR_Map.GraphPane.XAxis.Scale.Min = OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min
            OTDR.Graph.Refresh()
            OTDR.Map.Refresh()
            UpdateScopeImage()
            OTDR.SchematicTab.Refresh()
            Tab_Identification.Refresh()
            OTDR.EventTable.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Adds the trace to the loaded set keyed by its file path, the same key used to find its
    ''' curves and list row.
    ''' </summary>
    Public Sub LoadMacroLinkedFile(ByVal LoadTrace As OTDR_Trace_Class)
        OTDR.Graph.LoadedTraces.Add(LoadTrace, LoadTrace.FilePath)
    End Sub
#End Region
#Region "OTDR"

    ''' <summary>
    ''' Enabling the dropdown only when a trace is loaded keeps the IOR box and ChangeIOR out of
    ''' reach with nothing to apply them to; Click repeats the same check.
    ''' </summary>
    Private Sub TSB_IOR_MouseEnter(sender As Object, e As EventArgs) Handles TSB_IOR.MouseEnter
        If OTDR.Graph.LoadedTraces.Count = 0 Then
            TSB_IOR.DropDown.Enabled = False
        Else
            TSB_IOR.DropDown.Enabled = True
        End If
    End Sub

    Private Sub TSB_IOR_Click(sender As Object, e As EventArgs) Handles TSB_IOR.Click
        If OTDR.Graph.LoadedTraces.Count = 0 Then
            TSB_IOR.DropDown.Enabled = False
        Else
            TSB_IOR.DropDown.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter commits the typed IOR at once rather than waiting for the dropdown to close.
    ''' </summary>
    Private Sub IORbox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TSB_IOR_Box.KeyDown
        If e.KeyCode = Keys.Enter Then
            ChangeIOR()
        End If
    End Sub
    ''' <summary>
    ''' Runs when the dropdown closes. It applies the box value only if it differs from the trace's
    ''' stored IOR, and any exception puts the stored value back in the box.
    ''' </summary>
    Private Sub IORbox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSB_IOR.DropDownClosed
        If TSB_IOR.DropDown.Enabled Then
            Try
                If TSB_IOR_Box.Text <> OTDR.Graph.PrimaryTrace.IOR Then ChangeIOR()
            Catch ex As Exception
                TSB_IOR_Box.Text = OTDR.Graph.PrimaryTrace.IOR
            End Try

        End If
    End Sub
    ''' <summary>
    ''' The text is rounded to three decimals and must lie between 1 and 2 inclusive, so 1.4682
    ''' becomes 1.468 and is accepted. A value such as 2.5, or non-numeric text, restores the stored
    ''' IOR and shows a message, leaving the dropdown open.
    ''' </summary>
    Private Sub ChangeIOR()

        ' With no traces there is nothing to apply to, so the box is emptied.
        If OTDR.Graph.LoadedTraces.Count = 0 Then
            TSB_IOR_Box.Text = Nothing
            Exit Sub
        End If
        Try
            ' FormatNumber throws on text that is not a number, and that case is routed to the
            ' invalid path.
            TSB_IOR_Box.Text = FormatNumber(TSB_IOR_Box.Text, 3)
        Catch ex As Exception
            GoTo INVALIDIOR
        End Try

        If (TSB_IOR_Box.Text >= 1 And TSB_IOR_Box.Text <= 2) Then
            ' Both views are rebuilt below with only the primary trace, so the secondary is
            ' unloaded first and its row goes back to black.
            If OTDR.Graph.SecondaryTrace IsNot Nothing Then
                For Each Item As ListViewItem In ListView_FileList.Items
                    If Item.Name = OTDR.Graph.SecondaryTrace.FilePath Then Item.ForeColor = Color.Black
                Next
                UnloadTraceFromGraph(OTDR.Graph.SecondaryTrace)
            End If
            OTDR.Graph.PrimaryTrace.IOR = TSB_IOR_Box.Text
            ' Saved and then reloaded before anything else reads the trace, so pass/fail, the tabs
            ' and the curves below are all built from the reloaded trace.
            OTDR.Graph.PrimaryTrace.Save()
            OTDR.Graph.PrimaryTrace.Load()

            Dim PrimaryTraceColor As Color = Color.Red
            OTDR.Graph.PrimaryTrace.DeterminePassFail()

            OTDR.ThresholdTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
            OTDR.SummaryTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)

            ' Both plots are emptied and given just the primary curve. The trace's CurveItem links
            ' are then looked up again by label, because the old curve objects are no longer in
            ' the lists.
            OTDR.Graph.GraphControl.GraphPane.CurveList.Clear()
            OTDR.Map.GraphControl.GraphPane.CurveList.Clear()

            OTDR.Graph.GraphControl.GraphPane.AddCurve(OTDR.Graph.PrimaryTrace.FilePath, OTDR.Graph.PrimaryTrace.ZedGraph.PointList, PrimaryTraceColor, ZedGraph.SymbolType.Default)
            OTDR.Map.GraphControl.GraphPane.AddCurve(OTDR.Graph.PrimaryTrace.FilePath, OTDR.Graph.PrimaryTrace.ZedGraph.PointList, PrimaryTraceColor, ZedGraph.SymbolType.Default)
            OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem = OTDR.Graph.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath)
            OTDR.Graph.PrimaryTrace.Map.CurveItem = OTDR.Map.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath)
            ' The cursor items went out with the cleared curve lists, so both cursors are added
            ' back.
            OTDR.Graph.Cursors(0).AddToGraph()
            OTDR.Graph.Cursors(1).AddToGraph()
            OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)

            OTDR.Graph.Refresh()
            OTDR.Map.Refresh()
            OTDR.EventTable.Refresh()
            OTDR.SchematicTab.CreateFromTrace(OTDR.Graph.PrimaryTrace, 20, 20)
            Tab_Schematic.Refresh()

            GoTo DONE
        End If
' Reached both from a FormatNumber failure and from an out-of-range value; it exits before DONE,
' so the dropdown stays open for another try.
INVALIDIOR:
        TSB_IOR_Box.Text = OTDR.Graph.PrimaryTrace.IOR
        MessageBox.Show(My.Resources.str_IOR_must_be_between_1_and_2)
        Exit Sub
DONE:
        TSB_IOR.DropDown.Close()
    End Sub
    ''' <summary>
    ''' Maps an instrument range label and resolution to kilometres per point. Resolution must be
    ''' exactly "High" for the fine value; any other text gives the coarse one, and a range not
    ''' listed returns 0.0. For example "64km" with "Low" gives 0.012 km, or 12 m per point, while
    ''' the short-range labels and "250km" give 0.000125 whatever the resolution.
    ''' </summary>
    Public Function MyGetKmPerPointOVXA(ByVal Range As String, ByVal Resolution As String) As Double
        Dim ReturnAnswer As Double = 0.0
        Try
            Select Case Range
                Case "1", "1km", "250m", "500m", "250km"
                    ReturnAnswer = 0.000125
                Case "4", "4km"
                    If Resolution = "High" Then
                        ReturnAnswer = 0.000125
                    Else
                        ReturnAnswer = 0.0005
                    End If
                Case "16", "16km"
                    If Resolution = "High" Then
                        ReturnAnswer = 0.000125
                    Else
                        ReturnAnswer = 0.001
                    End If
                Case "64", "64km"
                    If Resolution = "High" Then
                        ReturnAnswer = 0.004
                    Else
                        ReturnAnswer = 0.012
                    End If
                Case "256", "256km"
                    If Resolution = "High" Then
                        ReturnAnswer = 0.008
                    Else
                        ReturnAnswer = 0.032
                    End If
            End Select
        Catch ex As Exception
            MessageBox.Show("test", "test", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ReturnAnswer
    End Function
    ''' <summary>
    ''' Messages 256 to 259 are WM_KEYDOWN, WM_KEYUP, WM_CHAR and WM_DEADCHAR. While the graph has
    ''' focus, each is passed to its KeyDown handler as a key-down event and reported as handled, so
    ''' the form's menus and other controls never see it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message,
                                               ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If msg.Msg = 256 Or msg.Msg = 257 Or msg.Msg = 258 Or msg.Msg = 259 Then
            If Me.OTDR.Graph.GraphControl.Focused Then
                Me.OTDR.Graph.OTDR_Graph_KeyDown(New System.Windows.Forms.KeyEventArgs(keyData))
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region
#Region "ListView"
    ''' <summary>
    ''' Returns early when the event list is empty, so LinkList is cleared only together with a
    ''' non-empty event list.
    ''' </summary>
    Public Sub ClearEventList()
        If ListView_EventList.Items.Count = 0 Then
            Exit Sub
        Else
            ListView_EventList.Items.Clear()
            LinkList.Items.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Recomputes every splice-loss value in the event table, then repaints the graph.
    ''' </summary>
    Public Sub RefreshEventAnalysis()
        OTDR.EventTable.RefreshAllSpliceLossMeasurements()
        OTDR.Graph.GraphControl.Refresh()
    End Sub


    Public Function _7000A_GetEventPropagationTime(ByVal EventIndex As Integer) As Integer
        ' Needs at least two points on the primary trace. CInt rounds half to even and throws
        ' OverflowException if the time exceeds the Integer range.
        Dim Resolution_m As Double = GetPrimaryTraceResolutionInMetersPerPoint()
        ' The round trip in the fibre in units of 100 ps, as the instrument's files (BriveDex)
        ' store it, so an added event sorts among them: twice the metres times the IOR, divided by
        ' 0.0299792458 (light in m per 100 ps). For example, index 1000 at 0.5 m per point and IOR
        ' 1.475 gives 1475 / 0.0299792458 ≈ 49201.
        Return CInt(EventIndex * Resolution_m * CDbl(OTDR.Graph.PrimaryTrace.IOR) * 2 / 0.0299792458)
    End Function

    ''' <summary>
    ''' Returns attenuation as the first Y minus the second Y, divided by the X span, in dB per
    ''' current distance unit, to three decimals with "dB" appended. Either index off the curve, or
    ''' a span under 0.05 units (including a second point before the first), gives "N/A". For
    ''' example, Y 10 at X 1 and Y 8 at X 3 gives 1.000dB.
    ''' </summary>
    Public Function dBperKmLoss(ByVal FirstIndex As Integer, ByVal SecondIndex As Integer) As String
        If FirstIndex < 0 OrElse FirstIndex > Me.OTDR.Graph.PrimaryTraceCurve.Points.Count - 1 Then
            Return "N/A"
        End If
        If SecondIndex < 0 OrElse SecondIndex > Me.OTDR.Graph.PrimaryTraceCurve.Points.Count - 1 Then
            Return "N/A"
        End If
        Dim FirstPoint As PointPair = Me.OTDR.Graph.PrimaryTraceCurve.Points(FirstIndex)
        Dim SecondPoint As PointPair = Me.OTDR.Graph.PrimaryTraceCurve.Points(SecondIndex)
        If (SecondPoint.X - FirstPoint.X) < 0.05 Then
            Return "N/A"
        End If
        Return FormatNumber(((FirstPoint.Y - SecondPoint.Y) / (SecondPoint.X - FirstPoint.X)), 3, True, False, False) & "dB"
    End Function

#End Region
#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Temporarily moves cursor A to Index and refreshes it, so its splice-zone curves correspond
    ''' to that position. It reads the last Y of the zone 0 curve and the first Y of the zone 1
    ''' curve, and returns their difference. Cursor A is then put back and refreshed. Cursor A is
    ''' used whichever cursor is active.
    ''' </summary>
    Public Function GetLSALossAt(ByVal Index As Integer) As Double
        Dim OldActiveIndex = Me.OTDR.Graph.Cursors(0).Index
        Me.OTDR.Graph.Cursors(0).Index = Index
        Me.OTDR.Graph.Cursors(0).Refresh(Me.OTDR.Graph)

        Dim A As Double = Me.OTDR.Graph.Cursors(0).SpliceZones(0).MyCurve.Points(Me.OTDR.Graph.Cursors(0).SpliceZones(0).MyCurve.NPts - 1).Y
        Dim B As Double = Me.OTDR.Graph.Cursors(0).SpliceZones(1).MyCurve.Points(0).Y

        Me.OTDR.Graph.Cursors(0).Index = OldActiveIndex
        Me.OTDR.Graph.Cursors(0).Refresh(Me.OTDR.Graph)
        Return A - B
    End Function

    ''' <summary>
    ''' Takes the X of the second point as the spacing, which relies on the first point sitting at
    ''' zero and on there being at least two points. X is in the current display unit, so it is
    ''' converted to km and then to metres; 0.0005 km gives 0.5.
    ''' </summary>
    Public Function GetPrimaryTraceResolutionInMetersPerPoint() As Double
        Dim ResolutionInMetersPerPoint As Double
        ResolutionInMetersPerPoint = Convert_FromCurrent_ToKilometers(Me.OTDR.Graph.PrimaryTrace.ZedGraph.PointList(1).X) * 1000
        Return ResolutionInMetersPerPoint
    End Function
    ''' <summary>
    ''' Same as the primary version, but for any trace; the argument is only read.
    ''' </summary>
    Public Function GetTraceResolutionInMetersPerPoint(ByRef Trace As OTDR_Trace_Class) As Double
        Dim ResolutionInMetersPerPoint As Double
        ResolutionInMetersPerPoint = Convert_FromCurrent_ToKilometers(Trace.ZedGraph.PointList(1).X) * 1000
        Return ResolutionInMetersPerPoint
    End Function
    ''' <summary>
    ''' Uses the active cursor's splice-zone offsets. err is empty on success, "N/A" when the zones
    ''' would run off either end of the trace, and "err" when the LSA path throws; in the error
    ''' cases the value is 0.0. LossMode "LSA" hands over to GetLSALossAt, and any other mode uses
    ''' the averaging below.
    ''' </summary>
    Public Function CalculateSpliceLoss(ByVal Index As Integer, ByRef err As String) As Double
        err = ""
        If Index + Me.OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset < 0 Or Index + Me.OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset > Me.OTDR.Graph.PrimaryTrace.ZedGraph.PointList.Count - 1 Then
            err = "N/A"
            Return 0.0
        End If
        Select Case My.Settings.LossMode
            Case "LSA"
                Try
                    Return GetLSALossAt(Index)
                Catch ex As Exception
                    err = "err"
                    Return 0.0
                End Try
        End Select
        Dim ResolutionInMetersPerPoint As Double = GetTraceResolutionInMetersPerPoint(Me.OTDR.Graph.PrimaryTrace)
        ' The slope correction is the sum of the two zones' offset midpoints in points, turned
        ' into metres and scaled by the wavelength factor. For example, zone 0 at -10 to -2 and
        ' zone 1 at 4 to 20 give -6 + 12 = 6 points; at 0.5 m per point and 0.0002 that is 0.0006
        ' dB, held as a Single.
        Dim SlopeLoss As Single = (Me.OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset - Me.OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset) * 0.5 + Me.OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset + ((Me.OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset - Me.OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset) * 0.5 + Me.OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset)
        SlopeLoss *= ResolutionInMetersPerPoint
        SlopeLoss *= Me.SpliceSlopeAdjust
        ' Averages the Y values across zone 0's index range, skipping points off the curve; if the
        ' range is empty, the count stays zero and the average becomes NaN.
        Dim AverageA As Double = 0.0
        Dim NumThings As Integer = 0
        For A As Integer = Index + Me.OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset To Index + Me.OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset
            If A >= 0 And A <= Me.OTDR.Graph.PrimaryTraceCurve.NPts - 1 Then
                AverageA += Me.OTDR.Graph.PrimaryTrace.ZedGraph.PointList(A).Y
                NumThings += 1
            End If
        Next
        AverageA /= NumThings

        ' Same averaging over zone 1's index range, reusing the counter.
        Dim AverageB As Double = 0.0
        NumThings = 0
        For A As Integer = Index + Me.OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset To Index + Me.OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset
            If A >= 0 And A <= Me.OTDR.Graph.PrimaryTraceCurve.NPts - 1 Then
                AverageB += Me.OTDR.Graph.PrimaryTrace.ZedGraph.PointList(A).Y
                NumThings += 1
            End If
        Next
        AverageB /= NumThings

        ' The zone 0 mean minus the zone 1 mean, less the slope correction; with the example above
        ' and means of 20.0 and 19.7 dB this gives 0.2994.
        Return (AverageA - AverageB - SlopeLoss)
    End Function
    ''' <summary>
    ''' Formats the loss to three decimals with " dB". Either error code, "N/A" or "err", becomes
    ''' "N/A". The loss always comes from the primary trace and the active cursor.
    ''' </summary>
    Public Function CalculateSpliceLoss_String(ByRef Trace As OTDR_Trace_Class, ByVal Index As Integer) As String
        Dim err As String = ""
        Dim Loss As Double = Me.CalculateSpliceLoss(Index, err)
        If err = "" Then
            Return FormatNumber(Loss, 3, True, False, TriState.UseDefault) & " dB"
        End If
        Return "N/A"
    End Function
    ''' <summary>
    ''' Keeps both scope images in step with the primary trace, and clears them when there is none.
    ''' </summary>
    Public Sub UpdateScopeImage()
        If Me.OTDR.Graph.PrimaryTrace Is Nothing Then
            Me.OTDR.ScopeTab.ClearImage()
            Me.OTDR.ScopeTab.ClearImage2()
        Else
            Me.OTDR.ScopeTab.SetImage(Me.OTDR.Graph.PrimaryTrace.ScopeImage)
            Me.OTDR.ScopeTab.SetImage2(Me.OTDR.Graph.PrimaryTrace.ScopeImage2)
        End If
    End Sub
    ''' <summary>
    ''' Redraws the schematic whenever its picture box is resized.
    ''' </summary>
    Private Sub PictureBox_Schematic_SizeChanged(sender As Object, e As EventArgs)
        Me.OTDR.SchematicTab.Refresh()
    End Sub
#End Region
End Class
