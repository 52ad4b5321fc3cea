' Handles mouse and button input for the trace graph and several tabs of the main form. A graph
' mouse-down either switches the active cursor (right), cycles the wheel mode (middle), or starts
' ScrollTimer_GraphCursorDrag (left). That timer's ticks then move the active cursor or a
' splice-zone endpoint toward the pointer until mouse-up disables it. MouseWheelControls is the
' wheel mode, shared by the zoom button, the middle click and MouseWheelZoom, while
' ScrollTimerSecondTick, ChangingSpliceZones and CursorOnSplicePoint pass drag state between
' mouse-move, mouse-down, timer ticks and mouse-up. The remaining handlers attach LTS and scope
' files to the primary trace, and the canThisEventBe functions check event flags and span indices.
Imports MyToolbox.FourierTransform
Imports System.IO
Imports ZedGraph
Imports Ionic
Imports System.Drawing.Drawing2D

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The button caption itself holds the state here: clicks cycle X/Y, then X, then Y, then back
    ''' to X/Y, setting MouseWheelControls to match. A caption matching none of the three leaves the
    ''' mode unchanged, but the scrollbar is still updated.
    ''' </summary>
    Private Sub Button_ZoomScrollbarControl_Click(sender As Object, e As EventArgs) Handles Button_ZoomScrollbarControl.Click
        If Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X/Y" Then
            Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X"
            MouseWheelControls = "ZoomX"
        ElseIf Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X" Then
            Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": Y"
            MouseWheelControls = "ZoomY"
        ElseIf Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": Y" Then
            Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X/Y"
            MouseWheelControls = "Zoom"
        End If
        UpdateZoomScrollbar()
    End Sub
    ''' <summary>
    ''' The scroll value is used directly as a point index on the primary trace's curve, which is
    ''' looked up by the trace's file path as its label.
    ''' </summary>
    Public Sub HScrollBar1_Scroll(sender As Object, e As ScrollEventArgs) Handles HScrollBar1.Scroll
        Dim b As Boolean = True
        If OTDR.Graph.PrimaryTrace IsNot Nothing AndAlso
           OTDR.Graph.PrimaryTrace.FilePath IsNot Nothing AndAlso
           OTDR.Graph.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath) IsNot Nothing AndAlso
           e.NewValue <= OTDR.Graph.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath).Points.Count Then

            ' b is always True, so this moves cursor 0 when it is active and cursor 1 in every
            ' other case.
            If OTDR.Graph.Cursors(0).Active = b Then
                OTDR.Graph.Cursors(0).Index = e.NewValue
            Else
                OTDR.Graph.Cursors(1).Index = e.NewValue
            End If
            ' Cursors are refreshed here only when neither axis is zoomed; Handles_Cursor_Moved
            ' runs either way.
            If OTDR.Graph.Zoom = 1 And OTDR.Graph.ZoomY = 1 Then OTDR.Graph.Refresh_Cursors()
            OTDR.Graph.Handles_Cursor_Moved()
        End If
    End Sub

    ''' <summary>
    ''' Graph events
    ''' </summary>
    Public Function OTDR_Graph_MouseDownEvent(zgControl As ZedGraph.ZedGraphControl, e As System.Windows.Forms.MouseEventArgs) As Boolean Handles OTDR_Graph.MouseDownEvent
        ' With no traces loaded nothing happens and False is returned; every other path returns
        ' True.
        If OTDR.Graph.LoadedTraces.Count = 0 Then Return False

        If e.Button = MouseButtons.Left Then
            OTDR_Graph_LeftMouseButtonDownEvent(e.X, e.Y)

        ElseIf e.Button = MouseButtons.Right Then
            OTDR.Graph.ChangeActiveCursor()

        ElseIf e.Button = MouseButtons.Middle Then
            ' Converts the graph-relative click point into form coordinates by adding the splitter
            ' offsets and the tab header height, so the tooltip appears near the pointer.
            Dim p As Point = New Point(e.X, e.Y)
            p.X += SplitContainer1.Location.X
            p.X += SplitContainer1.SplitterDistance
            p.Y += SplitContainer1.Location.Y
            p.Y += SplitContainer3.SplitterDistance
            p.Y += Tab_Control.ItemSize.Height

            ' Middle clicks cycle ZoomX, ZoomY, Cursor, then back to Zoom through the Else branch,
            ' which also catches any value not matched above. Each step shows a one-second tooltip
            ' and sets the button caption. In Cursor mode the caption reads X/Y, so a later button
            ' click resumes its own cycle at X.
            If MouseWheelControls = My.Resources.str_Zoom Then
                MouseWheelControls = "ZoomX"
                ToolTip_MouseWheelMode.ToolTipTitle = My.Resources.str_Mouse_Wheel_Control
                ToolTip_MouseWheelMode.Show(My.Resources.str_Zoom & " X", Me, p, 1000)
                Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X"

            ElseIf MouseWheelControls = "ZoomX" Then
                MouseWheelControls = "ZoomY"
                ToolTip_MouseWheelMode.ToolTipTitle = My.Resources.str_Mouse_Wheel_Control
                ToolTip_MouseWheelMode.Show(My.Resources.str_Zoom & " Y", Me, p, 1000)
                Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": Y"

            ElseIf MouseWheelControls = "ZoomY" Then
                MouseWheelControls = "Cursor"
                ToolTip_MouseWheelMode.ToolTipTitle = My.Resources.str_Mouse_Wheel_Control
                ToolTip_MouseWheelMode.Show(My.Resources.str_Cursor, Me, p, 1000)
                Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X/Y"

            Else
                MouseWheelControls = "Zoom"
                ToolTip_MouseWheelMode.ToolTipTitle = My.Resources.str_Mouse_Wheel_Control
                ToolTip_MouseWheelMode.Show(My.Resources.str_Zoom & " X/Y", Me, p, 1000)
                Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X/Y"

            End If
            UpdateZoomScrollbar()
        End If
        Return True
    End Function
    ''' <summary>
    ''' A click within 2% of the visible x-range of the inactive cursor makes that cursor active.
    ''' For example, on an axis from 0 to 10 the band is 0.2, so a click at 5.1 with cursor B at 5.0
    ''' selects B. This is skipped while the pointer is over a splice point, so that click edits the
    ''' splice zone instead.
    ''' </summary>
    Public Sub OTDR_Graph_LeftMouseButtonDownEvent(x As Integer, y As Integer)
        If CursorOnSplicePoint = -1 Then
            Dim val1, val2 As Double
            OTDR.Graph.GraphControl.GraphPane.ReverseTransform(New PointF(x, y), val1, val2)
            Dim cursorA = OTDR.Graph.Cursors(0).Line.Location.X
            Dim cursorB = OTDR.Graph.Cursors(1).Line.Location.X
            Dim dist As Double = (OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max - OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min) * 0.02

            If OTDR.Graph.Cursors(0).Active Then
                If val1 > cursorB - dist And val1 < cursorB + dist Then
                    OTDR.Graph.SetActiveCursor_B()
                    ' Converts the cursor's X scale value to a pixel column, then moves the screen
                    ' pointer onto that cursor line while keeping the click's Y, so the drag that
                    ' follows starts on the line.
                    Dim newx = OTDR.Graph.GraphControl.GraphPane.GeneralTransform(New PointF(OTDR.Graph.Cursors(1).Line.Location.X, 0), CoordType.AxisXY2Scale).X
                    Cursor.Position = OTDR.Graph.GraphControl.PointToScreen(New Point(newx, y))
                End If
            ElseIf OTDR.Graph.Cursors(1).Active Then
                If val1 > cursorA - dist And val1 < cursorA + dist Then
                    OTDR.Graph.SetActiveCursor_A()
                    Dim newx = OTDR.Graph.GraphControl.GraphPane.GeneralTransform(New PointF(OTDR.Graph.Cursors(0).Line.Location.X, 0), CoordType.AxisXY2Scale).X
                    Cursor.Position = OTDR.Graph.GraphControl.PointToScreen(New Point(newx, y))
                End If
            Else
                OTDR.Graph.Refresh()
            End If
        End If

        ' The first tick waits 200 ms, so a short click does not drag straight away. Clearing
        ' ScrollTimerSecondTick marks the next tick as the first one of this drag.
        ScrollTimerSecondTick = False
        ScrollTimer_GraphCursorDrag.Interval = 200
        ScrollTimer_GraphCursorDrag.Enabled = True

        ' With snapping enabled, one tick runs at once, so the cursor jumps to the click point
        ' without waiting for the timer.
        If My.Settings.GraphLeftClickSnap = True Then ScrollTimer_GraphCursorDrag_Tick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Ends any cursor drag or splice-zone edit. Returning Nothing from a Boolean function yields
    ''' False.
    ''' </summary>
    Public Function OTDR_Graph_MouseUpEvent(zgControl As ZedGraph.ZedGraphControl, e As System.Windows.Forms.MouseEventArgs) As Boolean Handles OTDR_Graph.MouseUpEvent
        ScrollTimerSecondTick = False
        ScrollTimer_GraphCursorDrag.Enabled = False
        ChangingSpliceZones = False
        Return Nothing
    End Function
    ''' <summary>
    ''' Zoom factors change by 1.2 per wheel event and are clamped to 1..100. Cursor mode instead
    ''' steps the active cursor along the primary trace.
    ''' </summary>
    Public Sub MouseWheelZoom(delta As Integer)
        If OTDR.Graph.LoadedTraces.Count = 0 Then Return
        If MouseWheelControls = "Cursor" Then
            ' Wheel deltas come in multiples of 120 per notch. The Double result is rounded into
            ' the Integer, so 240 gives 2, and a partial delta of 60 gives 0.5, which rounds to 0
            ' and leaves the cursor where it is.
            delta = delta / 120
            Dim newindex As Integer
            ' The step is the square of the notch count, so one notch moves 1 point and two
            ' notches in one event move 4. Squaring loses the sign, so the branch restores the
            ' direction.
            If delta > 0 Then
                newindex = OTDR.Graph.ActiveCursorIndex + delta * delta
            Else
                newindex = OTDR.Graph.ActiveCursorIndex - delta * delta
            End If
            ' An index beyond either end of the curve is ignored rather than clamped, so the
            ' cursor stays put near the trace ends.
            If newindex < 0 Or newindex > OTDR.Graph.PrimaryTraceCurve.Points.Count - 1 Then Return
            OTDR.Graph.ActiveCursorIndex = newindex
            OTDR.Graph.Handles_Cursor_Moved()
        ElseIf MouseWheelControls = "Zoom" Then
            If delta > 0 Then OTDR.Graph.Zoom *= 1.2 Else OTDR.Graph.Zoom /= 1.2
            If OTDR.Graph.Zoom < 1 Then OTDR.Graph.Zoom = 1
            If OTDR.Graph.Zoom > 100 Then OTDR.Graph.Zoom = 100

            If delta > 0 Then OTDR.Graph.ZoomY *= 1.2 Else OTDR.Graph.ZoomY /= 1.2
            If OTDR.Graph.ZoomY < 1 Then OTDR.Graph.ZoomY = 1
            If OTDR.Graph.ZoomY > 100 Then OTDR.Graph.ZoomY = 100

            ' Combined mode keeps X and Y zoom equal by raising both to the larger value. For
            ' example, Zoom 2 and ZoomY 1 become 2.4 and 1.2 after one notch up, and ZoomY is then
            ' raised to 2.4.
            If OTDR.Graph.Zoom > OTDR.Graph.ZoomY Then OTDR.Graph.ZoomY = OTDR.Graph.Zoom
            If OTDR.Graph.Zoom < OTDR.Graph.ZoomY Then OTDR.Graph.Zoom = OTDR.Graph.ZoomY
        ElseIf MouseWheelControls = "ZoomX" Then
            If delta > 0 Then OTDR.Graph.Zoom *= 1.2 Else OTDR.Graph.Zoom /= 1.2
            If OTDR.Graph.Zoom < 1 Then OTDR.Graph.Zoom = 1
            If OTDR.Graph.Zoom > 100 Then OTDR.Graph.Zoom = 100
        ElseIf MouseWheelControls = "ZoomY" Then
            If delta > 0 Then OTDR.Graph.ZoomY *= 1.2 Else OTDR.Graph.ZoomY /= 1.2
            If OTDR.Graph.ZoomY < 1 Then OTDR.Graph.ZoomY = 1
            If OTDR.Graph.ZoomY > 100 Then OTDR.Graph.ZoomY = 100
        End If
        ' The scrollbar, graph and map are refreshed after every wheel event, including cursor
        ' moves.
        UpdateZoomScrollbar()

        OTDR.Graph.Refresh()
        OTDR.Map.Refresh()
    End Sub
    Public Sub MouseWheelEvent(sender As Object, e As MouseEventArgs) Handles OTDR_Graph.MouseWheel
        MouseWheelZoom(e.Delta)
    End Sub
    ''' <summary>
    ''' Only performs hover detection, and skips it while a drag or splice-zone edit is in progress,
    ''' so the splice-point state set on hover cannot change mid-drag.
    ''' </summary>
    Public Sub OTDR_Graph_MouseMoveEvent(sender As Object, e As MouseEventArgs) Handles OTDR_Graph.MouseMove
        If OTDR.Graph.LoadedTraces.Count = 0 Then Return
        If ScrollTimer_GraphCursorDrag.Enabled = True Then Return
        If ChangingSpliceZones = True Then Return
        Dim val1, val2 As Double
        ' Uses the current screen pointer position rather than the event coordinates, converted to
        ' graph scale values.
        OTDR.Graph.GraphControl.GraphPane.ReverseTransform(OTDR.Graph.GraphControl.PointToClient(Windows.Forms.Cursor.Position), val1, val2)
        ' Splice endpoints can only be hovered in the Splice or LSA loss modes. Otherwise
        ' CursorOnSplicePoint is reset to -1, so a left click always drags the cursor.
        If My.Settings.LossMode = "Splice" Or My.Settings.LossMode = "LSA" Then
            OTDR.Graph.TestIfCursorOverSplicePoint()
        Else
            CursorOnSplicePoint = -1
        End If

        If CursorOnSplicePoint = -1 Then
            TestIfCursorOverCursor(val1, val2)
        End If
    End Sub
    ''' <summary>
    ''' Each tick moves either a splice-zone endpoint or the active cursor toward the pointer. After
    ''' the first tick the interval drops to 1 ms, so dragging keeps tracking until mouse-up stops
    ''' the timer.
    ''' </summary>
    Public Sub ScrollTimer_GraphCursorDrag_Tick(eventSender As Object, e As EventArgs) Handles ScrollTimer_GraphCursorDrag.Tick
        Dim newPT As New PointF

        ' When the graph is not zoomed, the tick counts as a later one from the start, so the
        ' interval drops to 1 ms after this first tick.
        If OTDR.Graph.Zoom = 1 And OTDR.Graph.ZoomY = 1 Then ScrollTimerSecondTick = True
        Dim pt As PointF = OTDR.Graph.GraphControl.PointToClient(Cursor.Position)
        OTDR.Graph.GraphControl.GraphPane.ReverseTransform(pt, newPT.X, newPT.Y)

        ' CursorOnSplicePoint 1 and 2 select the start and end of zone 0, and 3 and 4 those of
        ' zone 1. Offsets are stored relative to the active cursor index. Each zone keeps its
        ' start at least 2 points before its end; zone 0 must end at or before the cursor, and
        ' zone 1 must start at least 2 points after it.
        If CursorOnSplicePoint <> -1 Then
            ' Setting this makes mouse-move skip hover tests until mouse-up clears it.
            ChangingSpliceZones = True
            Dim index = SnapIndex(newPT.X)
            If CursorOnSplicePoint = 1 Then
                OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset = index - OTDR.Graph.ActiveCursorIndex
                If OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset > OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset - 2 Then
                    OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset = OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset - 2
                End If
            ElseIf CursorOnSplicePoint = 2 Then
                ' Example: cursor at index 500 and zone 0 starting at offset -10; dragging the end
                ' to index 503 gives offset 3, which passes the start+2 check (-8) and is then
                ' clamped to 0.
                OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset = index - OTDR.Graph.ActiveCursorIndex
                If OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset < OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset + 2 Then
                    OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset = OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(0).CursorOffset + 2
                End If
                If OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset > 0 Then
                    OTDR.Graph.ActiveCursor.SpliceZones(0).EndPoints(1).CursorOffset = 0
                End If
            ElseIf CursorOnSplicePoint = 3 Then
                OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset = index - OTDR.Graph.ActiveCursorIndex
                If OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset > OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset - 2 Then
                    OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset = OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset - 2
                End If
                If OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset < 2 Then
                    OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset = 2
                End If
            ElseIf CursorOnSplicePoint = 4 Then
                OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset = index - OTDR.Graph.ActiveCursorIndex
                If OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset < OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset + 2 Then
                    OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(1).CursorOffset = OTDR.Graph.ActiveCursor.SpliceZones(1).EndPoints(0).CursorOffset + 2
                End If
            End If

            OTDR.Graph.Refresh()
            ' The measurement tab is refreshed so its values reflect the new zone boundaries on
            ' every tick of the drag.
            OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)

            If Not ScrollTimerSecondTick Then
                ScrollTimerSecondTick = True
            Else
                ScrollTimer_GraphCursorDrag.Interval = 1
            End If
            Return
        End If

        ' Unzoomed, the cursor follows the pointer directly, with the pointer clamped to the
        ' visible axis range before snapping to a point index.
        If OTDR.Graph.Zoom = 1 And OTDR.Graph.ZoomY = 1 Then
            If newPT.X < OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min Then newPT.X = OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min
            If newPT.X > OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max Then newPT.X = OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max
            OTDR.Graph.ActiveCursorIndex = SnapIndex(newPT.X)
        Else
            '// zoomed in - scroll acceleration
            Dim Xoffset As Double = OTDR.Graph.ActiveCursor.Line.Location.X
            ' Distance in scale units from the active cursor line to the pointer. On the first
            ' tick the cursor moves the whole way.
            Dim amount As Double = newPT.X - Xoffset

            ' On later ticks the cursor moves a quarter of the distance less a dead band of
            ' MajorStep/16, so it glides faster the farther the pointer is. For example, with
            ' MajorStep 1.6 the band is 0.1: a distance of 2.0 moves 0.4 per tick, while 0.3 gives
            ' 0.075, which is inside the band, so the cursor stops.
            If ScrollTimerSecondTick = True Then
                amount /= 4
                Dim step2 As Double = OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.MajorStep / 16
                If amount > 0 Then
                    If amount > step2 Then
                        amount -= step2
                    Else
                        amount = 0
                    End If
                Else
                    If amount < -step2 Then
                        amount += step2
                    Else
                        amount = 0
                    End If
                End If
            End If
            newPT.X = Xoffset + amount
            OTDR.Graph.ActiveCursorIndex = SnapIndex(newPT.X)
        End If

        OTDR.Map.Refresh()
        OTDR.Graph.Refresh()
        ' The first tick keeps the 200 ms interval; every later tick runs at 1 ms.
        If Not ScrollTimerSecondTick Then
            ScrollTimerSecondTick = True
        Else
            ScrollTimer_GraphCursorDrag.Interval = 1
        End If

        OTDR.Graph.Handles_Cursor_Moved()
    End Sub
    ''' <summary>
    ''' Attaches a power meter or LTS file to the primary trace, which is saved at once when the
    ''' file parses as valid.
    ''' </summary>
    Private Sub Button_LTS_Measurement_Link_Click(sender As Object, e As EventArgs) Handles Button_LTS_Measurement_Link.Click
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error, MessageBoxButtons.OK)
            Return
        End If

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.InitialDirectory = My.Settings.FileDirectory
        OpenFileDialog1.Filter = My.Resources.str_Power_Meter_Files & " (*.csv;*.lts)|*.csv;*.lts" &
                                 "|" & My.Resources.str_LTS_Files & " (*.lts)|*.lts"
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Try
                ' A failure while loading is reported and ends the handler, leaving the trace
                ' unchanged.
                OTDR.LTSTab.SetFile(OpenFileDialog1.FileName)
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK)
                Return
            End Try

            ' An invalid file shows its parse error, or a header-not-found message when no error
            ' text exists. The tab is then refreshed and the trace keeps its previous link.
            If OTDR.LTSTab.File Is Nothing OrElse OTDR.LTSTab.File.valid = False Then
                Dim msg As String = ""
                If OTDR.LTSTab.File IsNot Nothing Then msg = OTDR.LTSTab.File.parseError
                If msg.Length = 0 Then msg = My.Resources.str_Header_not_found
                MessageBox.Show(msg, My.Resources.str_Error, MessageBoxButtons.OK)
                OTDR.LTSTab.Refresh()
                Return
            End If

            OTDR.Graph.PrimaryTrace.LTSFile = OTDR.LTSTab.File
            OTDR.Graph.PrimaryTrace.Save()
        End If
    End Sub
    ''' <summary>
    ''' Clicking inside any of the first three identification tables opens the header editor, but
    ''' only for traces whose path ends in .SOR, checked without regard to case.
    ''' </summary>
    Private Sub Tab_Identification_MouseClick(sender As Object, e As MouseEventArgs) Handles Tab_Identification.MouseClick
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            If OTDR.IdentificationTab.Tables(0).rect.Contains(e.X, e.Y) Or
               OTDR.IdentificationTab.Tables(1).rect.Contains(e.X, e.Y) Or
               OTDR.IdentificationTab.Tables(2).rect.Contains(e.X, e.Y) Then
                If OTDR.Graph.PrimaryTrace.FilePath.ToUpper.EndsWith(".SOR") Then
                    Form_TelcordiaHeaderEditor.Show()
                End If
            End If
        End If
    End Sub
    Private Sub Tab_Thresholds_MouseClick(sender As Object, e As MouseEventArgs) Handles Tab_Thresholds.MouseClick
        OTDR.ThresholdTab.MouseClick(sender, e)
    End Sub
    Private Sub Tab_Summary_MouseClick(sender As Object, e As MouseEventArgs) Handles Tab_Summary.MouseClick
        OTDR.SummaryTab.MouseClick(sender, e)
    End Sub
    ''' <summary>
    ''' Hit test is strict, so clicks exactly on an item's border do not count. Every item
    ''' containing the point has its event passed on, in list order.
    ''' </summary>
    Private Sub PictureBox_Schematic_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox_Schematic.MouseClick
        For Each itm As Class_OTDR_Schematic_Tab.SchematicItem In OTDR.SchematicTab.items
            If e.X > itm.rect.Left And e.X < itm.rect.Right And e.Y > itm.rect.Top And e.Y < itm.rect.Bottom Then
                EventList_SelectEvent(itm._event)
            End If
        Next
    End Sub
    ''' <summary>
    ''' A left click loads a BMP as the first scope image of the primary trace, and a right click
    ''' clears it, even when no trace is loaded.
    ''' </summary>
    Private Sub PictureBox_Scope_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox_Scope.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If OTDR.Graph.PrimaryTrace Is Nothing Then
                MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error, MessageBoxButtons.OK)
                Return
            End If

            OpenFileDialog1.FileName = "*.bmp"
            OpenFileDialog1.InitialDirectory = My.Settings.FileDirectory
            OpenFileDialog1.Filter = My.Resources.str_Scope_File & " (*.bmp) | *.bmp"
            If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
            Try
                OTDR.ScopeTab.SetImage(OpenFileDialog1.FileName)
                ' The trace takes the image only after SetImage returns, so a load that throws
                ' leaves the trace's image unchanged.
                OTDR.Graph.PrimaryTrace.ScopeImage = OTDR.ScopeTab.ScopeImage.Image
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK)
            End Try
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            OTDR.ScopeTab.ClearImage()
            If OTDR.Graph.PrimaryTrace IsNot Nothing Then OTDR.Graph.PrimaryTrace.ScopeImage = Nothing
            Label_ScopeImage1Filename.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the first scope image handler, but works on the second image through SetImage2,
    ''' ClearImage2 and ScopeImage2.
    ''' </summary>
    Private Sub PictureBox_Scope2_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox_Scope2.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If OTDR.Graph.PrimaryTrace Is Nothing Then
                MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error, MessageBoxButtons.OK)
                Return
            End If

            OpenFileDialog1.FileName = "*.bmp"
            OpenFileDialog1.InitialDirectory = My.Settings.FileDirectory
            OpenFileDialog1.Filter = My.Resources.str_Scope_File & " (*.bmp) | *.bmp"
            If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
            Try
                OTDR.ScopeTab.SetImage2(OpenFileDialog1.FileName)
                OTDR.Graph.PrimaryTrace.ScopeImage2 = OTDR.ScopeTab.ScopeImage2.Image
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK)
            End Try
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            OTDR.ScopeTab.ClearImage2()
            If OTDR.Graph.PrimaryTrace IsNot Nothing Then OTDR.Graph.PrimaryTrace.ScopeImage2 = Nothing
            Label_ScopeImage1Filename.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Span events can never be an end. Any other event must lie after the end of every launch span
    ''' and before the end of every receive span, and the collection is indexed from 1 to Count.
    ''' </summary>
    Public Function canThisEventBeSetAsEnd(e As OTDR_Event_Class) As Boolean
        If e.Flags.Span = True Then Return False

        For i As Integer = 1 To OTDR.Graph.PrimaryTrace.Events.Collection.Count
            Dim e1 As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(i)
            If e1.Flags.Launch = True And e1.SpanEndIndex >= e.Index Then Return False
        Next
        For i As Integer = 1 To OTDR.Graph.PrimaryTrace.Events.Collection.Count
            Dim e1 As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(i)
            If e1.Flags.Receive = True And e1.SpanEndIndex <= e.Index Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Only span events are protected from removal.
    ''' </summary>
    Public Function canThisEventBeRemoved(e As OTDR_Event_Class) As Boolean
        If e.Flags.Span = True Then Return False
        Return True
    End Function
    ''' <summary>
    ''' A launch must be a span event that begins before the first receive event in collection
    ''' order; only that first receive is compared. It must also have another span event after it in
    ''' the collection, so the last span can never be a launch.
    ''' </summary>
    Public Function canThisEventBeSetAsLaunch(e As OTDR_Event_Class) As Boolean
        If e.Flags.Span = False Then Return False

        For n As Integer = 1 To OTDR.Graph.PrimaryTrace.Events.Collection.Count
            Dim e1 As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(n)
            If e1.Flags.Receive = True Then
                If e.SpanBeginIndex < e1.SpanBeginIndex Then
                    Exit For
                Else
                    Return False
                End If
            End If
        Next
        Dim StartSpan As Boolean = False
        Dim Found As Boolean = False
        For n As Integer = 1 To OTDR.Graph.PrimaryTrace.Events.Collection.Count
            Dim e1 As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(n)
            If e1.Flags.Span = True And e1.SpanBeginIndex = e.SpanBeginIndex Then
                StartSpan = True
            ElseIf StartSpan = True And e1.Flags.Span = True Then
                Found = True
                Exit For
            End If
        Next
        If Found = False Then Return False Else Return True
    End Function
    ''' <summary>
    ''' A receive must be a span event whose span ends after the beginning of the first launch event
    ''' found. It also cannot be the first span event in the collection, matched by SpanBeginIndex;
    ''' if there are no span events, the second loop allows it.
    ''' </summary>
    Public Function canThisEventBeSetAsReceive(e As OTDR_Event_Class) As Boolean
        If e.Flags.Span = False Then Return False
        For n As Integer = 1 To OTDR.Graph.PrimaryTrace.Events.Collection.Count
            Dim e1 As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(n)
            If e1.Flags.Launch = True Then
                If e.SpanEndIndex > e1.SpanBeginIndex Then
                    Exit For
                Else
                    Return False
                End If
            End If
        Next
        For n As Integer = 1 To OTDR.Graph.PrimaryTrace.Events.Collection.Count
            Dim e1 As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(n)
            If e1.Flags.Span = True Then
                If e1.SpanBeginIndex <> e.SpanBeginIndex Then
                    Exit For
                Else
                    Return False
                End If
            End If
        Next
        Return True
    End Function
End Class
