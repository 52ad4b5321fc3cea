' Shows one OTDR trace on a ZedGraph control with two cursors (A in slot 0, B in slot 1), numbered
' event markers, and a zoom that centres on the active cursor. The constructor stores the control
' and parent and then calls New_InitializeCommon, which builds the cursors, styles the pane and
' ends with Refresh. Refresh runs in a fixed order: event markers on first load, overview map
' visibility, Refresh_Scale, then Refresh_Cursors, which clamps indices through Check_Cursors
' before redrawing. Arrow and Enter keys move the active cursor index and raise CursorMoved, which
' this class handles itself to redraw, rescale when zoomed and sync frmMain's scrollbar and
' measurement tab. Curves are looked up in CurveList by the primary trace's FilePath, so that
' curve must already be on the pane before scaling or key handling.
Imports ZedGraph

Public Class Class_OTDR_Graph

    Public WithEvents GraphControl As ZedGraph.ZedGraphControl
    Public EventMarkers As List(Of TextObj)

    ''' <summary>
    ''' Cursor A lives at index 0 and cursor B at index 1; every property and method below addresses
    ''' only these two slots.
    ''' </summary>
    Public Cursors(2) As Class_OTDR_Cursor

    ''' <summary>
    ''' A value of 1 on both axes means the full, unzoomed view; any other value makes Refresh_Scale
    ''' centre the view on the active cursor and divide the visible span by this factor.
    ''' </summary>
    Public Zoom As Double
    Public ZoomY As Double

    ''' <summary>
    ''' Only the count is read here: a count of 1 triggers event-marker creation in Refresh, and a
    ''' count of 0 makes ZoomFactor return 1 and the Enter key do nothing.
    ''' </summary>
    Public LoadedTraces As Collection
    Public ParentOTDR As Class_OTDR

    Private _PrimaryTrace As OTDR_Trace_Class
    Private _SecondaryTrace As OTDR_Trace_Class

    ''' <summary>
    ''' Raised after keyboard moves and handled by Handles_Cursor_Moved in this same class.
    ''' </summary>
    Public Event CursorMoved()

    Public Sub New(ByRef zg As ZedGraphControl, ByRef p As Class_OTDR)
        ParentOTDR = p
        GraphControl = zg
        EventMarkers = New List(Of TextObj)
        New_InitializeCommon()
    End Sub
    Public Sub New_InitializeCommon()

        LoadedTraces = New Collection

        Cursors(0) = New Class_OTDR_Cursor(GraphControl, Color.Blue, "A")
        Cursors(1) = New Class_OTDR_Cursor(GraphControl, Color.Red, "B")

        ' Each splice-zone curve gets its own label, because CurveList lookups by string go by
        ' label text.
        Cursors(0).SpliceZones(0).MyCurve.Label.Text = "SpliceCurveA0"
        Cursors(0).SpliceZones(1).MyCurve.Label.Text = "SpliceCurveA1"
        Cursors(1).SpliceZones(0).MyCurve.Label.Text = "SpliceCurveB0"
        Cursors(1).SpliceZones(1).MyCurve.Label.Text = "SpliceCurveB1"

        Zoom = 1
        ZoomY = 1

        With GraphControl.GraphPane

            With .XAxis
                .MajorGrid.IsVisible = True
                .MajorGrid.DashOn = 0.0F
                .MajorGrid.Color = Color.LightGray
                .MajorTic.IsOpposite = False
                .MinorTic.IsAllTics = False
                .Title.IsVisible = False
                .Scale.Format = "f2"
                .Scale.FontSpec.Size = 12
                .Scale.FontSpec.Family = "Courier"
                .Scale.IsSkipLastLabel = True
            End With

            With .YAxis
                .MajorGrid.IsVisible = True
                .MajorGrid.DashOn = 0.0F
                .MajorGrid.Color = Color.LightGray
                .MajorTic.IsOpposite = False
                .MinorTic.IsAllTics = False
                .Title.IsVisible = False
                .Scale.Format = "f2"
                .Scale.FontSpec.Size = 12
                .Scale.FontSpec.Family = "Courier"
                .Scale.IsSkipFirstLabel = True
                .Scale.IsSkipLastLabel = True
            End With

            With .Legend
                .IsVisible = False
                .Position = LegendPos.BottomFlushLeft
                .IsHStack = False
            End With

            With .Margin
                .Top = 0
                .Bottom = 10
                .Right = 0
                .Left = 10
            End With

            With .Title
                .IsVisible = False
            End With

            .Y2Axis.IsVisible = False
            .Border.IsVisible = False

        End With

        GraphControl.IsShowPointValues = True
        GraphControl.IsShowContextMenu = False

        ' The ActiveCursor getter returns A only when A's own flag is set and B otherwise, so
        ' switching goes through ChangeActiveCursor, which flips both flags together.
        Cursors(1).Active = False

        ' Both cursor lines and labels are added to the pane, but only cursor A's splice-zone
        ' endpoints are.
        With GraphControl.GraphPane.GraphObjList
            .Add(Cursors(0).Line)
            .Add(Cursors(1).Line)
            .Add(Cursors(0).Label)
            .Add(Cursors(1).Label)
            .Add(Cursors(0).SpliceZones(0).EndPoints(0).ZedGraphObject)
            .Add(Cursors(0).SpliceZones(0).EndPoints(1).ZedGraphObject)
            .Add(Cursors(0).SpliceZones(1).EndPoints(0).ZedGraphObject)
            .Add(Cursors(0).SpliceZones(1).EndPoints(1).ZedGraphObject)
        End With

        ' At construction no trace is loaded, so this gives the default 0..1 by 0..40 scale and
        ' creates no markers.
        Refresh()

    End Sub

    ''' <summary>
    ''' Throws if PrimaryTrace is Nothing, because FilePath is read before the lookup.
    ''' </summary>
    Public ReadOnly Property PrimaryTraceCurve As CurveItem
        Get
            Return GraphControl.GraphPane.CurveList(PrimaryTrace.FilePath)
        End Get
    End Property

    Public Property ActiveCursor As Class_OTDR_Cursor
        Get
            If Cursors(0).Active Then
                Return Me.Cursors(0)
            Else
                Return Me.Cursors(1)
            End If
        End Get
        Set(value As Class_OTDR_Cursor)
            If value Is Me.Cursors(0) Then
                SetActiveCursor_A()
            Else
                SetActiveCursor_B()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Index is a Double and the setter does no clamping; Check_Cursors and the key handler bring
    ''' it back into range.
    ''' </summary>
    Public Property ActiveCursorIndex As Double
        Get
            If Cursors(0).Active Then
                Return Cursors(0).Index
            Else
                Return Cursors(1).Index
            End If
        End Get
        Set(value As Double)
            If Cursors(0).Active Then
                Cursors(0).Index = value
            Else
                Cursors(1).Index = value
            End If
        End Set
    End Property

    Public Property InactiveCursorIndex As Double
        Get
            If Cursors(0).Active Then
                Return Cursors(1).Index
            Else
                Return Cursors(0).Index
            End If
        End Get
        Set(value As Double)
            If Cursors(0).Active Then
                Cursors(1).Index = value
            Else
                Cursors(0).Index = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ranges up to 1000 m give 1, and each larger range gives its length divided by 1000 (8000 m
    ''' gives 8). A range not listed falls out of the Select without a Return, so the property
    ''' returns the Double default of 0.
    ''' </summary>
    Public ReadOnly Property ZoomFactor() As Double
        Get

            If PrimaryTrace Is Nothing Then Return 1
            If LoadedTraces.Count = 0 Then Return 1

            Select Case PrimaryTrace.RangeInMeters
                Case 250
                    Return 1
                Case 500
                    Return 1
                Case 1000
                    Return 1
                Case 2000
                    Return 2
                Case 4000
                    Return 4
                Case 8000
                    Return 8
                Case 16000
                    Return 16
                Case 32000
                    Return 32
                Case 64000
                    Return 64
                Case 128000
                    Return 128
                Case 256000
                    Return 256
            End Select

        End Get
    End Property

    Public Property PrimaryTrace As OTDR_Trace_Class
        Get
            Return _PrimaryTrace
        End Get
        Set(value As OTDR_Trace_Class)
            ' Assigning a trace links it back to this graph through ParentGraph; assigning Nothing
            ' clears the field but leaves the old trace's link untouched.
            _PrimaryTrace = value
            If Not _PrimaryTrace Is Nothing Then
                _PrimaryTrace.ParentGraph = Me
            End If
        End Set
    End Property

    Public Property SecondaryTrace As OTDR_Trace_Class
        Get
            Return _SecondaryTrace
        End Get
        Set(value As OTDR_Trace_Class)
            _SecondaryTrace = value
            If Not _SecondaryTrace Is Nothing Then
                _SecondaryTrace.ParentGraph = Me
            End If
        End Set
    End Property

    Public Sub Refresh()

        ' test if first load
        If LoadedTraces.Count = 1 Then
            ' Markers are built from PrimaryTrace only when exactly one trace is loaded; with more
            ' traces loaded, the markers already on the pane stay as they are.
            AddEventMarkers(PrimaryTrace)
        End If

        If Not frmMain.OTDR Is Nothing Then
            ' The overview map is shown only while either axis is zoomed.
            If Zoom = 1 And ZoomY = 1 Then
                frmMain.OTDR.Map.GraphControl.Visible = False
            Else
                frmMain.OTDR.Map.GraphControl.Visible = True
            End If
        End If

        ' Scaling runs before the cursors are redrawn so they are placed against the new axis
        ' range.
        Refresh_Scale()

        Refresh_Cursors()

        GraphControl.Refresh()

    End Sub

    ''' <summary>
    ''' Example with a last point at X 10, Zoom 4, ZoomY 1 and the active cursor at (3, 20): dx =
    ''' 10/4/2 = 1.25, so X runs 1.75..4.25; dy = 40/1/2 = 20, so Y runs 0..40; the X major step is
    ''' 10/4/10 = 0.25, which gives ten grid divisions across the view.
    ''' </summary>
    Public Sub Refresh_Scale()

        Dim MaxX As Double

        ' The full vertical span is a fixed 40 units, regardless of the trace data.
        Dim MaxY As Double = 40

        If PrimaryTrace Is Nothing Then

            MaxX = 1

            GraphControl.GraphPane.XAxis.Scale.Min = 0
            GraphControl.GraphPane.XAxis.Scale.Max = MaxX
            GraphControl.GraphPane.YAxis.Scale.Min = 0
            GraphControl.GraphPane.YAxis.Scale.Max = MaxY

            GraphControl.GraphPane.YAxis.Scale.Format = "f2"

        Else

            Dim c As CurveItem = GraphControl.GraphPane.CurveList(PrimaryTrace.FilePath)
            ' The X extent is the X of the last point, so the curve's points are taken to be in
            ' ascending X order.
            MaxX = c.Points(c.Points.Count - 1).X

            If Zoom = 1 And ZoomY = 1 Then

                GraphControl.GraphPane.XAxis.Scale.Max = MaxX
                GraphControl.GraphPane.XAxis.Scale.Min = c.Points(0).X

                GraphControl.GraphPane.YAxis.Scale.Min = 0
                GraphControl.GraphPane.YAxis.Scale.Max = MaxY

                GraphControl.GraphPane.YAxis.Scale.Format = "f2"

                For Each o As GraphObj In GraphControl.GraphPane.GraphObjList
                    ' In the full view the markers sit at Y 2, the same height AddEventMarkers
                    ' gives them when they are created.
                    If o.Tag = "EventMarker" Then
                        DirectCast(o, TextObj).Location.Y = 2
                    End If
                Next

            Else

                ' The Double index is converted to the curve's Integer point indexer, so a
                ' fractional index is rounded.
                Dim tX As Single = c(ActiveCursorIndex).X
                Dim tY As Single = c(ActiveCursorIndex).Y

                Dim dx As Double = MaxX / Zoom / 2
                Dim dy As Double = MaxY / ZoomY / 2

                GraphControl.GraphPane.XAxis.Scale.Min = tX - dx
                GraphControl.GraphPane.XAxis.Scale.Max = tX + dx

                GraphControl.GraphPane.YAxis.Scale.Min = tY - dy
                GraphControl.GraphPane.YAxis.Scale.Max = tY + dy

                GraphControl.GraphPane.YAxis.Scale.Format = "f2"

                ' Keeps markers 5% of the visible span above the bottom edge; with ZoomY 2 the
                ' span is 20, so they sit 1 unit above the minimum.
                Dim dma As Object = GraphControl.GraphPane.YAxis.Scale.Max - GraphControl.GraphPane.YAxis.Scale.Min

                For Each o As GraphObj In GraphControl.GraphPane.GraphObjList
                    If o.Tag = "EventMarker" Then
                        DirectCast(o, TextObj).Location.Y = GraphControl.GraphPane.YAxis.Scale.Min + (dma * 0.05)
                    End If
                Next

            End If

        End If

        ' Anchoring the first tic at the minimum makes the grid start at the left and bottom edges
        ' instead of at round numbers.
        GraphControl.GraphPane.XAxis.Scale.BaseTic = GraphControl.GraphPane.XAxis.Scale.Min
        GraphControl.GraphPane.YAxis.Scale.BaseTic = GraphControl.GraphPane.YAxis.Scale.Min

        ' With no trace, MaxX is 1, which gives an X step of 0.1.
        GraphControl.GraphPane.XAxis.Scale.MajorStep = MaxX / Zoom / 10
        GraphControl.GraphPane.YAxis.Scale.MajorStep = MaxY / ZoomY / 10

    End Sub

    ''' <summary>
    ''' Keeps A at or before B. If A has passed B, the inactive cursor is pulled to the active one's
    ''' index. Both are then capped at the last point: with 1000 points and A at 1200, both end at
    ''' 999.
    ''' </summary>
    Public Sub Check_Cursors()

        If Not PrimaryTrace Is Nothing Then

            If Cursors(0).Index > Cursors(1).Index Then
                If ActiveCursor Is Cursors(0) Then
                    Cursors(1).Index = Cursors(0).Index
                Else
                    Cursors(0).Index = Cursors(1).Index
                End If
            End If

            If Cursors(0).Index >= PrimaryTrace.ZedGraph.CurveItem.NPts Then
                Cursors(0).Index = PrimaryTrace.ZedGraph.CurveItem.NPts - 1
                Cursors(1).Index = PrimaryTrace.ZedGraph.CurveItem.NPts - 1
            End If

            If Cursors(1).Index >= PrimaryTrace.ZedGraph.CurveItem.NPts Then
                Cursors(1).Index = PrimaryTrace.ZedGraph.CurveItem.NPts - 1
            End If

        End If

    End Sub

    Public Sub Refresh_Cursors()

        ' Clamping comes first so the cursor drawing and frmMain's labels never see an index past
        ' the curve.
        Check_Cursors()

        Cursors(0).Refresh(Me)
        Cursors(1).Refresh(Me)

        frmMain.CursorLabels_Update()

    End Sub


    Public Sub SetActiveCursor_A()
        ' Toggles only when A is not already active, so repeated calls do not flip back and forth.
        If Not Cursors(0).Active Then ChangeActiveCursor()
    End Sub


    Public Sub SetActiveCursor_B()
        If Cursors(0).Active Then ChangeActiveCursor()
    End Sub


    ''' <summary>
    ''' Swaps the active flags and recolours the splice and LSA curves dark red for B or dark blue
    ''' for A. Each Try lets a missing curve fail silently, and a failure on the first name of a
    ''' pair skips the second.
    ''' </summary>
    Public Sub ChangeActiveCursor()

        If Cursors(0).Active Then
            Cursors(0).Active = False
            Cursors(1).Active = True
            Try
                GraphControl.GraphPane.CurveList("SpliceCurve1").Color = Color.DarkRed
                GraphControl.GraphPane.CurveList("SpliceCurve2").Color = Color.DarkRed
            Catch
            End Try
            Try
                GraphControl.GraphPane.CurveList("LSACurve1").Color = Color.DarkRed
                GraphControl.GraphPane.CurveList("LSACurve2").Color = Color.DarkRed
            Catch
            End Try
        Else
            Cursors(0).Active = True
            Cursors(1).Active = False
            Try
                GraphControl.GraphPane.CurveList("SpliceCurve1").Color = Color.DarkBlue
                GraphControl.GraphPane.CurveList("SpliceCurve2").Color = Color.DarkBlue
            Catch
            End Try
            Try
                GraphControl.GraphPane.CurveList("LSACurve1").Color = Color.DarkBlue
                GraphControl.GraphPane.CurveList("LSACurve2").Color = Color.DarkBlue
            Catch
            End Try
        End If

        ' The scrollbar is synced to the new active cursor before redrawing, and the map is
        ' refreshed afterwards so it reflects the switch.
        frmMain.HScrollBar1.Value = ActiveCursor.Index

        Refresh()

        frmMain.OTDR.Map.Refresh()

    End Sub

    Public Sub RemoveCurve(ByRef CurveItem As CurveItem)
        GraphControl.GraphPane.CurveList.Remove(CurveItem)
    End Sub

    ''' <summary>
    ''' Records which of the active cursor's four splice endpoints it is on (1 to 4, or -1 for
    ''' none); when several match, the later check wins. It redraws only when that value changes, so
    ''' repeated calls with no change cost nothing.
    ''' </summary>
    Public Sub TestIfCursorOverSplicePoint()

        Dim iLast As Integer

        iLast = frmMain.CursorOnSplicePoint
        frmMain.CursorOnSplicePoint = -1

        If ActiveCursor.SpliceZones(0).EndPoints(0).IsCursorOn Then frmMain.CursorOnSplicePoint = 1
        If ActiveCursor.SpliceZones(0).EndPoints(1).IsCursorOn Then frmMain.CursorOnSplicePoint = 2
        If ActiveCursor.SpliceZones(1).EndPoints(0).IsCursorOn Then frmMain.CursorOnSplicePoint = 3
        If ActiveCursor.SpliceZones(1).EndPoints(1).IsCursorOn Then frmMain.CursorOnSplicePoint = 4

        If iLast <> frmMain.CursorOnSplicePoint Then
            Refresh()
        End If

    End Sub

    Public Sub OTDR_Graph_KeyDownEvent(sender As Object, e As KeyEventArgs) Handles GraphControl.KeyDown
        OTDR_Graph_KeyDown(e)
    End Sub

    Public Sub OTDR_Graph_KeyDown(e As KeyEventArgs)

        If Not PrimaryTrace Is Nothing Then

            ' The keyboard limit is the second-to-last point (Count - 2), whereas Check_Cursors
            ' allows up to the last point.
            Dim iMaxX As Integer = GraphControl.GraphPane.CurveList(PrimaryTrace.FilePath).Points.Count - 2

            If e.KeyCode = Keys.Enter Then

                ' enter key
                OTDR_Graph_EnterKeyPress()

            ElseIf e.KeyCode = Keys.Right Or e.KeyCode = Keys.Up Then
                ' arrow keys

                ' move active cursor right
                If Cursors(0).Active Then
                    ' Both branches do the same thing, because ActiveCursorIndex already routes to
                    ' whichever cursor is active.
                    ActiveCursorIndex += 1
                Else
                    ActiveCursorIndex += 1
                End If

            ElseIf e.KeyCode = Keys.Left Or e.KeyCode = Keys.Down Then

                ' move active cursor left
                If Cursors(0).Active Then
                    ActiveCursorIndex -= 1
                    If Cursors(0).Index < 0 Then
                        Cursors(0).Index = 0
                    End If
                Else
                    ActiveCursorIndex -= 1
                    If Cursors(1).Index < 0 Then
                        Cursors(1).Index = 0
                    End If
                End If

            End If

            ' Runs after every key, not just the arrows, so both cursors always end up within
            ' 0..iMaxX.
            If Cursors(0).Index < 0 Then Cursors(0).Index = 0
            If Cursors(1).Index < 0 Then Cursors(1).Index = 0
            If Cursors(0).Index > iMaxX Then Cursors(0).Index = iMaxX
            If Cursors(1).Index > iMaxX Then Cursors(1).Index = iMaxX

            frmMain.HScrollBar1.Value = ActiveCursorIndex

            ' The handler in this class redraws the cursors, rescales when zoomed and updates the
            ' measurement tab.
            RaiseEvent CursorMoved()

        End If

    End Sub

    ''' <summary>
    ''' Jumps to the first event in collection order whose Index is past the active cursor. With
    ''' events at 100, 400 and 900 and the cursor at 400, it moves to 900; from 900 it wraps to 100.
    ''' </summary>
    Public Sub OTDR_Graph_EnterKeyPress()

        ' move to next splice point

        If Not LoadedTraces.Count = 0 Then

            Dim Moved As Boolean = False

            For Each Evnt As OTDR_Event_Class In PrimaryTrace.Events.Collection
                If Evnt.Index > ActiveCursorIndex Then
                    frmMain.MoveToIndex(Evnt.Index)
                    Refresh()
                    Moved = True
                    Exit For
                End If
            Next

            If Not Moved Then
                ' After the last event it wraps to the first one (the Collection counts from 1). The
                ' Try covers a trace with no events.
                Try
                    frmMain.MoveToIndex(PrimaryTrace.Events.Collection(1).Index)
                    Refresh()
                Catch
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' The scale is recomputed only when zoomed, because only a zoomed view is centred on the
    ''' cursor. Invalidate followed by Refresh forces an immediate repaint.
    ''' </summary>
    Public Sub Handles_Cursor_Moved() Handles Me.CursorMoved

        Refresh_Cursors()

        If Zoom > 1 Or ZoomY > 1 Then
            Refresh_Scale()
            frmMain.OTDR.Map.Refresh()
        End If

        frmMain.OTDR.MeasurementTab.UpdateFromTrace(frmMain.OTDR.Graph.PrimaryTrace)

        frmMain.HScrollBar1.Value = ActiveCursorIndex

        GraphControl.Invalidate()
        GraphControl.Refresh()

    End Sub
    ''' <summary>
    ''' Rebuilds the numbered markers for trace t in two passes. The first pass only notes whether a
    ''' launch or receive span exists. The second skips span events, but a span event flags the next
    ''' event to be labelled L or R. When a launch span exists, events before it get no marker. For
    ''' the events launch-span, A, B, C(EOF), A is labelled L, B is labelled 2 and C is labelled E,
    ''' because the counter still advances for relabelled markers.
    ''' </summary>
    Friend Sub AddEventMarkers(ByRef t As OTDR_Trace_Class)

        Dim launch As Boolean = False
        Dim receive As Boolean = False
        Dim first_EndMarker As Boolean = False
        Dim firstLaunch_true As Boolean = False
        Dim firstReceive_true As Boolean = False

        ' Old markers are taken off the pane first so repeated calls do not stack duplicates.
        For Each pt As TextObj In EventMarkers
            GraphControl.GraphPane.GraphObjList.Remove(pt)
        Next

        EventMarkers.Clear()

        For Each evnt As OTDR_Event_Class In t.Events.Collection

            If evnt.Flags.Span Then
                ' found launch cable length
                If evnt.Flags.Launch Then
                    launch = True
                ElseIf evnt.Flags.Receive Then
                    receive = True
                End If
            End If

        Next

        Dim labelCount As Integer = 1

        For Each evnt As OTDR_Event_Class In t.Events.Collection

            If evnt.Flags.Span Then

                If evnt.Flags.Launch Then
                    firstLaunch_true = True
                End If

                If evnt.Flags.Receive Then
                    firstReceive_true = True
                End If

                Continue For

            End If

            ' Skips events that come before the launch span; once one marker has been placed,
            ' first_EndMarker stops any further skipping.
            If launch And Not firstLaunch_true And Not first_EndMarker Then
                Continue For
            End If

            If launch Then
                first_EndMarker = True
            End If

            ' Distance is measured from the launch location of the main form's primary trace and
            ' converted to the current unit. The Y of 2 is later replaced by Refresh_Scale when
            ' the view is zoomed.
            Dim getKM As Double = UoM.Convert_FromKilometers_ToCurrent(evnt.DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm)
            Dim tt As New ZedGraph.TextObj(labelCount.ToString(),
                                           getKM,
                                           (2), ZedGraph.CoordType.AxisXYScale, ZedGraph.AlignH.Center, AlignV.Center)

            ' End and receive markers are white; others are green when the event passes overall
            ' and pink when it fails.
            If evnt.Flags.EOF Or firstReceive_true Then
                tt.FontSpec.Fill.Color = Color.White
            Else
                If evnt.Flags.Pass.Overall Then
                    tt.FontSpec.Fill.Color = Color.LightGreen
                Else
                    tt.FontSpec.Fill.Color = Color.Pink
                End If
            End If

            If evnt.Flags.EOF Then
                ' End marker
                tt.Text = "E"
            ElseIf firstLaunch_true Then
                tt.Text = "L"
            ElseIf firstReceive_true Then
                tt.Text = "R"
            End If

            ' Markers are drawn behind the curves and clipped to the chart area, so a zoomed view
            ' hides those outside it.
            tt.ZOrder = ZOrder.H_BehindAll
            tt.IsClippedToChartRect = True
            tt.FontSpec.Size = 14
            tt.FontSpec.IsBold = True
            tt.FontSpec.IsItalic = False

            tt.FontSpec.Border.IsVisible = True
            tt.FontSpec.Border.IsAntiAlias = False
            tt.FontSpec.Border.InflateFactor = 1
            tt.FontSpec.Border.Width = 1


            tt.FontSpec.Fill.IsVisible = True
            tt.FontSpec.Fill.IsScaled = True

            ' Refresh_Scale finds markers by this tag in order to reposition them.
            tt.Tag = "EventMarker"

            EventMarkers.Add(tt)

            labelCount += 1

            ' Stops at the end-of-fibre event when there is no receive span, or at the first
            ' marker after a receive span. Otherwise it clears the L/R flags so the next span
            ' cycle can set them again.
            If evnt.Flags.EOF And Not receive Then

                ' end marker, not present in launch and receive data
                Exit For

            ElseIf firstReceive_true Then

                'Re-draw range start after the return lengths
                Exit For

            Else
                ' Need to redraw for each trace cycle in launch and receive data
                firstLaunch_true = False
                firstReceive_true = False
            End If

        Next

        ' add even markers to graphics screen

        For Each pt As TextObj In EventMarkers
            GraphControl.GraphPane.GraphObjList.Add(pt)
        Next

    End Sub

End Class
