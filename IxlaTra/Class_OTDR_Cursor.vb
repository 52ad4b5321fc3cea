' Draws a vertical marker on a ZedGraph plot at a point index of the primary trace, with two
' splice zones (four endpoints) on either side, and derives a loss in dB and a distance label from
' them. The constructor builds the line, the label and the zones. AddToGraph then puts the objects
' on the pane. After that, each Refresh moves everything to match the current axes and
' My.Settings.LossMode, and ends by calling RefreshLossMeasurement. The trace data comes from the
' shared frmMain.OTDR.Graph rather than only from the graph passed in.
Imports ZedGraph

Public Class Class_OTDR_Cursor


    Public Line As LineObj
    Public Label As TextObj
    Public Index As Double
    ''' <summary>
    ''' A VB array bound of 2 gives three slots; the constructor fills slots 0 and 1, and only those
    ''' two are used below.
    ''' </summary>
    Public SpliceZones() As Class_OTDR_Splice_Zone = New Class_OTDR_Splice_Zone(2) {}
    Public Loss As Double
    Public LossString As String
    Public Distance As Double
    Public DistanceString As String

    Public MouseCursorHover As Boolean
    Public MyGraph As ZedGraph.ZedGraphControl

    Private _Active As Boolean

    Public Sub New(ByRef p As ZedGraph.ZedGraphControl, ByVal color As Color, ByVal _label As String)
        MyGraph = p
        ' The starting coordinates are placeholders, because Refresh overwrites the location and
        ' height from the live axes.
        Line = New LineObj(color, 0.44, 0, 0.44, 24)
        Line.Line.Width = 2
        Line.ZOrder = ZOrder.B_BehindLegend
        Label = New TextObj(_label, 0, 0, CoordType.AxisXYScale, AlignH.Left, AlignV.Bottom)
        Label.FontSpec.IsBold = True
        Label.FontSpec.Border.IsVisible = False
        Label.FontSpec.FontColor = color
        Label.ZOrder = ZOrder.C_BehindChartBorder

        ' The zones must exist before Active is assigned further down, because the Active setter
        ' calls ShowSpliceZones on both of them.
        SpliceZones(0) = New Class_OTDR_Splice_Zone(Me)
        SpliceZones(1) = New Class_OTDR_Splice_Zone(Me)

        SpliceZones(0).MyCurve.Color = color
        SpliceZones(1).MyCurve.Color = color

        ' Offsets are counted in trace points relative to Index. Zone 0 spans from 32 points
        ' before the cursor up to the cursor, and zone 1 spans from 32 to 64 points after it.
        SpliceZones(0).EndPoints(0).CursorOffset = -32
        SpliceZones(0).EndPoints(1).CursorOffset = 0
        SpliceZones(1).EndPoints(0).CursorOffset = 32
        SpliceZones(1).EndPoints(1).CursorOffset = 64
        Active = True
        Index = 0

        MouseCursorHover = False
    End Sub

    ''' <summary>
    ''' Two cursors are equal when label text, Index and Active all match, not when they are the
    ''' same object; &lt;&gt; below is its exact negation.
    ''' </summary>
    Public Shared Operator =(ByVal a As Class_OTDR_Cursor, ByVal b As Class_OTDR_Cursor) As Boolean
        If a.Label.Text = b.Label.Text And a.Index = b.Index And a.Active = b.Active Then
            Return True
        Else
            Return False
        End If
    End Operator
    Public Shared Operator <>(ByVal a As Class_OTDR_Cursor, ByVal b As Class_OTDR_Cursor) As Boolean
        If a.Label.Text = b.Label.Text And a.Index = b.Index And a.Active = b.Active Then
            Return False
        Else
            Return True
        End If
    End Operator

    ''' <summary>
    ''' Inactive cursors are drawn dashed and lose their splice zones; active ones are drawn solid
    ''' with zones shown.
    ''' </summary>
    Public Property Active As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            _Active = value
            If value = True Then
                Line.Line.Style = Drawing2D.DashStyle.Solid
                ShowSpliceZones()
            Else
                Line.Line.Style = Drawing2D.DashStyle.Dash
                HideSpliceZones()
            End If
        End Set
    End Property
    ''' <summary>
    ''' This reads and sets the pen's IsVisible flag, which is separate from the object-level
    ''' Line.IsVisible that Refresh toggles.
    ''' </summary>
    Public Property Visible As Boolean
        Get
            Return Line.Line.IsVisible
        End Get
        Set(value As Boolean)
            If value = True Then
                Line.Line.IsVisible = True
                ShowSpliceZones()
            Else
                Line.Line.IsVisible = False
                HideSpliceZones()
            End If
        End Set
    End Property

    Public Sub HideSpliceZones()
        SpliceZones(0).Hide()
        SpliceZones(1).Hide()
    End Sub
    Public Sub ShowSpliceZones()
        SpliceZones(0).Show()
        SpliceZones(1).Show()
    End Sub

    ''' <summary>
    ''' The label is not added here. Each zone's curve is replaced by the item AddCurve returns,
    ''' built from the old curve's label and points, so MyCurve then refers to the plotted curve.
    ''' The colour becomes green, overriding the constructor's colour.
    ''' </summary>
    Public Sub AddToGraph()
        MyGraph.GraphPane.GraphObjList.Add(Line)
        MyGraph.GraphPane.GraphObjList.Add(SpliceZones(0).EndPoints(0).ZedGraphObject)
        MyGraph.GraphPane.GraphObjList.Add(SpliceZones(0).EndPoints(1).ZedGraphObject)
        MyGraph.GraphPane.GraphObjList.Add(SpliceZones(1).EndPoints(0).ZedGraphObject)
        MyGraph.GraphPane.GraphObjList.Add(SpliceZones(1).EndPoints(1).ZedGraphObject)
        SpliceZones(0).MyCurve = MyGraph.GraphPane.AddCurve(SpliceZones(0).MyCurve.Label.Text, SpliceZones(0).MyCurve.Points, Color.FromArgb(0, 200, 0), SymbolType.Default)
        SpliceZones(1).MyCurve = MyGraph.GraphPane.AddCurve(SpliceZones(1).MyCurve.Label.Text, SpliceZones(1).MyCurve.Points, Color.FromArgb(0, 200, 0), SymbolType.Default)
        CType(SpliceZones(0).MyCurve, LineItem).Line.Width = 4
        CType(SpliceZones(1).MyCurve, LineItem).Line.Width = 4
    End Sub


    Public Sub Refresh(ByRef Graph As Class_OTDR_Graph)

        ' With no traces loaded there is no point to index, so the marker is hidden and nothing
        ' else is updated.
        If Graph.LoadedTraces.Count = 0 Then
            Line.IsVisible = False
            Label.IsVisible = False
            Exit Sub
        End If

        ' Index is converted to an integer point position in the primary trace, and that point's X
        ' becomes the line's position.
        Dim _x As Double = Graph.PrimaryTrace.ZedGraph.CurveItem.Points(Index).X
        ' The line is stretched across the whole current Y scale so it reaches top and bottom at
        ' any zoom.
        Line.Location.TopLeft = New PointF(_x, Graph.GraphControl.GraphPane.YAxis.Scale.Min)
        Line.Location.Height = Graph.GraphControl.GraphPane.YAxis.Scale.Max - Graph.GraphControl.GraphPane.YAxis.Scale.Min

        ' A cursor scrolled outside the visible X range is hidden together with its zones.
        If _x < Graph.GraphControl.GraphPane.XAxis.Scale.Min Or _x > Graph.GraphControl.GraphPane.XAxis.Scale.Max Then
            Line.IsVisible = False
            HideSpliceZones()
        Else
            Line.IsVisible = True
            ShowSpliceZones()
        End If

        SpliceZones(0).Refresh(Graph)
        SpliceZones(1).Refresh(Graph)

        ' Endpoints sit at Index plus their offset, clamped to the trace. For example, with Index
        ' 10, offset -32 gives -22, which is clamped to point 0. Only the lower bound is checked
        ' for zone 0 and only the upper bound for zone 1.
        If My.Settings.LossMode = "Splice" Then
            Dim NewIndex(4) As ZedGraph.PointPair

            If Index + SpliceZones(0).EndPoints(0).CursorOffset < 0 Then '0 indexed
                NewIndex(0) = frmMain.OTDR.Graph.PrimaryTraceCurve(0)
            Else
                NewIndex(0) = frmMain.OTDR.Graph.PrimaryTraceCurve(Index + SpliceZones(0).EndPoints(0).CursorOffset) '0 indexed
            End If

            If Index + SpliceZones(0).EndPoints(1).CursorOffset < 0 Then '0 indexed
                NewIndex(1) = frmMain.OTDR.Graph.PrimaryTraceCurve(0)
            Else
                NewIndex(1) = frmMain.OTDR.Graph.PrimaryTraceCurve(Index + SpliceZones(0).EndPoints(1).CursorOffset) '0 indexed
            End If

            ' For example, with Index equal to NPts minus 40, offset 32 lands on NPts minus 8,
            ' while offset 64 overshoots and is pinned to the last point.
            If Index + SpliceZones(1).EndPoints(0).CursorOffset >= frmMain.OTDR.Graph.PrimaryTraceCurve.NPts Then '0 indexed
                NewIndex(2) = frmMain.OTDR.Graph.PrimaryTraceCurve(frmMain.OTDR.Graph.PrimaryTraceCurve.NPts - 1)
            Else
                NewIndex(2) = frmMain.OTDR.Graph.PrimaryTraceCurve(Index + SpliceZones(1).EndPoints(0).CursorOffset) '0 indexed
            End If

            If Index + SpliceZones(1).EndPoints(1).CursorOffset >= frmMain.OTDR.Graph.PrimaryTraceCurve.NPts Then '0 indexed
                NewIndex(3) = frmMain.OTDR.Graph.PrimaryTraceCurve(frmMain.OTDR.Graph.PrimaryTraceCurve.NPts - 1)
            Else
                NewIndex(3) = frmMain.OTDR.Graph.PrimaryTraceCurve(Index + SpliceZones(1).EndPoints(1).CursorOffset) '0 indexed
            End If

            SpliceZones(0).EndPoints(0).Refresh(NewIndex(0))
            SpliceZones(0).EndPoints(1).Refresh(NewIndex(1))

            SpliceZones(1).EndPoints(0).Refresh(NewIndex(2))
            SpliceZones(1).EndPoints(1).Refresh(NewIndex(3))

            ' Visibility is applied again because the zone refreshes above may have changed it.
            If Line.IsVisible Then ShowSpliceZones() Else HideSpliceZones()
        ElseIf My.Settings.LossMode = "LSA" Then
            SpliceZones(0).EndPoints(0).Refresh(SpliceZones(0).MyCurve(0))
            SpliceZones(0).EndPoints(1).Refresh(SpliceZones(0).MyCurve(SpliceZones(0).MyCurve.NPts - 1 + SpliceZones(0).EndPoints(1).CursorOffset))

            SpliceZones(1).EndPoints(0).Refresh(SpliceZones(1).MyCurve(SpliceZones(1).EndPoints(0).CursorOffset))
            SpliceZones(1).EndPoints(1).Refresh(SpliceZones(1).MyCurve(SpliceZones(1).MyCurve.NPts - 1))

            If Line.IsVisible Then ShowSpliceZones() Else HideSpliceZones()
        Else
            HideSpliceZones()
        End If

        If MouseCursorHover = True Then
            Line.Line.Width = 3
        Else
            Line.Line.Width = 2
        End If

        RefreshLossMeasurement()
    End Sub

    ''' <summary>
    ''' LSA mode subtracts the first Y of zone 1's curve from the last Y of zone 0's curve. If
    ''' either curve is empty it exits early, leaving Loss, Distance and both strings unchanged.
    ''' </summary>
    Public Sub RefreshLossMeasurement()
        'Refresh Loss
        If My.Settings.LossMode = "LSA" Then
            If SpliceZones(0).MyCurve.NPts = 0 Then Exit Sub
            If SpliceZones(1).MyCurve.NPts = 0 Then Exit Sub
            Dim y1 As Double = CType(SpliceZones(0).MyCurve.Points(SpliceZones(0).MyCurve.NPts - 1), PointPairBase).Y
            Dim y2 As Double = CType(SpliceZones(1).MyCurve.Points(0), PointPairBase).Y
            Loss = y1 - y2
        Else
            Dim y1 As Double = 0
            Dim y2 As Double = 0
            Dim _res As Double = frmMain.GetTraceResolutionInMetersPerPoint(frmMain.OTDR.Graph.PrimaryTrace)
            Dim Offsets(4) As Object
            Offsets(0) = SpliceZones(0).EndPoints(0).CursorOffset
            Offsets(1) = SpliceZones(0).EndPoints(1).CursorOffset
            Offsets(2) = SpliceZones(1).EndPoints(0).CursorOffset
            Offsets(3) = SpliceZones(1).EndPoints(1).CursorOffset

            Dim _zoneA_length As Integer = Math.Abs(Offsets(0) - Offsets(1))
            Dim _zoneB_length As Integer = Offsets(3) - Offsets(2)

            ' Position is the distance in points between the two zone midpoints. With offsets -32,
            ' 0, 32, 64 that is |-32 + 16| + (32 + 16) = 64 points, which is then turned into a
            ' slope correction using metres per point and SpliceSlopeAdjust.
            Dim Position As Single = Math.Abs(Offsets(0) + (_zoneA_length * 0.5)) + (Offsets(2) + (_zoneB_length * 0.5))

            Position = Position * _res
            Position = Position * frmMain.SpliceSlopeAdjust

            'Average Loss
            Dim _c1 As Integer = 0
            ' Windows are inclusive, and points outside the trace are skipped and not counted. For
            ' example, with Index 10 zone A runs from -22 to 10, but only points 0 to 10 count,
            ' giving _c1 = 11.
            For i As Integer = Index + Offsets(0) To Index + Offsets(1)
                If i < 0 OrElse i >= frmMain.OTDR.Graph.PrimaryTraceCurve.NPts Then Continue For 'skip if we go out of bounds
                y1 += CType(frmMain.OTDR.Graph.PrimaryTrace.ZedGraph.PointList(i), PointPairBase).Y
                _c1 += 1
            Next
            Dim _c2 As Integer = 0
            For i As Integer = Index + Offsets(2) To Index + Offsets(3)
                If i < 0 OrElse i >= frmMain.OTDR.Graph.PrimaryTraceCurve.NPts Then Continue For 'skip if we go out of bounds
                y2 += CType(frmMain.OTDR.Graph.PrimaryTrace.ZedGraph.PointList(i), PointPairBase).Y
                _c2 += 1
            Next

            ' If every point of a window was skipped, the count is zero and this Double division
            ' yields NaN.
            y1 = y1 / _c1 'average of y for zone 1
            y2 = y2 / _c2 'average of y for zone 2

            Loss = y1 - y2 - Position
        End If

        ' Three decimals, with a leading zero, a minus sign instead of parentheses, and the
        ' locale's default digit grouping.
        LossString = FormatNumber(Loss, 3, TriState.True, TriState.False, TriState.UseDefault) & " dB"

        ' Distance is the X of the primary trace at the cursor, shown with four decimals and the
        ' current unit's suffix.
        Distance = CType(frmMain.OTDR.Graph.PrimaryTraceCurve(Index), PointPairBase).X
        DistanceString = FormatNumber(Distance, 4, TriState.True, TriState.False, TriState.UseDefault) & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
    End Sub

End Class
