' Shows the stretch of trace around a cursor that is used for loss measurement, drawn as a thick
' black curve with two ellipse end point markers. Each marker holds an offset in samples from the
' cursor's index. Refresh gathers the primary trace points between the two offsets. Depending on
' My.Settings.LossMode, it draws them as they are, replaces them with a fitted straight line, or
' hides the zone. On each refresh a marker converts its pixel size to axis units, and it doubles
' that size while the mouse is over it.
Imports ZedGraph

Public Class Class_OTDR_Splice_Zone

    Public EndPoints(2) As Class_OTDR_Splice_Zone_End_Point_Marker

    Public MyCurve As CurveItem
    Public MyCursor As Class_OTDR_Cursor

    Public Sub New(ByRef p As Class_OTDR_Cursor)
        MyCursor = p
        EndPoints(0) = New Class_OTDR_Splice_Zone_End_Point_Marker(Me)
        EndPoints(1) = New Class_OTDR_Splice_Zone_End_Point_Marker(Me)
        ' An empty curve is added to the cursor's pane now, and Refresh later replaces its points.
        MyCurve = MyCursor.MyGraph.GraphPane.AddCurve("", New PointPairList(), Color.Black, SymbolType.Default)
        DirectCast(MyCurve, LineItem).Line.Width = 3
    End Sub

    Public Sub Hide()
        MyCurve.IsVisible = False
        EndPoints(0).SetVisible(False)
        EndPoints(1).SetVisible(False)
    End Sub

    Public Sub Show()
        ' The zone shows only while its cursor is active, so Refresh cannot reveal a zone for an
        ' inactive cursor.
        If MyCursor.Active Then
            MyCurve.IsVisible = True
            EndPoints(0).SetVisible(True)
            EndPoints(1).SetVisible(True)
        End If
    End Sub

    Public Sub Refresh(ByRef Graph As Class_OTDR_Graph)
        Dim c = frmmain.OTDR.Graph.PrimaryTraceCurve, selected_index As Integer
        Dim NewPointPairList As New PointPairList
        ' Offsets are relative to MyCursor.Index. For example, index 100 with offsets -5 and 5
        ' gives a span of 10 and samples 95 to 105 inclusive. Samples outside the curve are
        ' skipped.
        Dim data_span As Integer = EndPoints(1).CursorOffset - EndPoints(0).CursorOffset
        For i = 0 To data_span
            selected_index = EndPoints(0).CursorOffset + i + MyCursor.Index
            If selected_index >= 0 AndAlso selected_index <= c.NPts - 1 Then
                NewPointPairList.Add(c.Points.Item(selected_index).X, c.Points.Item(selected_index).Y)
            End If
        Next
        If My.Settings.LossMode = "LSA" Then
            'do the line fit
            Dim x1, x2 As Double, N As Integer
            ' A negative left offset fits the segment that ends at the cursor, with its length as
            ' N. Otherwise the segment that starts at the cursor is used. Offsets -5 and 5 give N
            ' = 5 and X from sample 95 to sample 100. An out-of-range end uses X = 0 on the left,
            ' or the last sample's X on the right.
            If EndPoints(0).CursorOffset < 0 Then
                N = Math.Abs(EndPoints(0).CursorOffset)
                Try
                    x1 = c.Points.Item(MyCursor.Index + EndPoints(0).CursorOffset).X
                Catch ex As Exception
                    x1 = 0
                End Try
                x2 = c.Points.Item(MyCursor.Index).X
            Else
                N = EndPoints(1).CursorOffset
                x1 = c.Points.Item(MyCursor.Index).X
                Try
                    x2 = c.Points.Item(MyCursor.Index + EndPoints(1).CursorOffset).X
                Catch ex As Exception
                    x2 = c.Points.Item(c.NPts - 1).X
                End Try
            End If

            ' The gathered points are replaced by N points on the least-squares line through them,
            ' spanning x1 to x2.
            NewPointPairList = NewPointPairList.LinearRegression(NewPointPairList, N, x1, x2)
            Show()
        ElseIf My.Settings.LossMode = "Splice" Then
            Show()
        Else
            Hide()
        End If
        MyCurve.Points = NewPointPairList
    End Sub

End Class

Public Class Class_OTDR_Splice_Zone_End_Point_Marker
    Public ZedGraphObject As EllipseObj

    Private MySpliceZone As Class_OTDR_Splice_Zone
    Public CursorOffset As Integer


    Public Sub New(ByRef p As Class_OTDR_Splice_Zone)
        MySpliceZone = p
        ZedGraphObject = New EllipseObj(0, 0, 0.1, 0.1, Color.Black, Color.Yellow)
        ' The markers start hidden in the two modes that Refresh hides the zone for.
        If My.Settings.LossMode = "2Point" Or My.Settings.LossMode = "DbPerKm" Then
            ZedGraphObject.IsVisible = False
        End If
        ZedGraphObject.IsClippedToChartRect = True
    End Sub

    Public Function IsCursorOn() As Boolean
        Dim x, y As Double
        Dim zg = MySpliceZone.MyCursor.MyGraph
        ' The mouse's screen position is converted to client and then to axis coordinates. The
        ' marker's Location Y is its top edge, so the hit test runs from Y - Height up to Y.
        zg.GraphPane.ReverseTransform(zg.PointToClient(Cursor.Position), x, y)
        With ZedGraphObject.Location
            If x > .X And x < .X + .Width And y > .Y - .Height And y < .Y Then
                Return True
            End If
        End With
        Return False
    End Function

    Public Sub SetVisible(Visible As Boolean)
        ZedGraphObject.IsVisible = False
        If Visible Then ZedGraphObject.IsVisible = True
    End Sub

    Public Sub Refresh(Location As PointPair)
        'this refresh was originally to fix the bug in the zedgraph library, where if you drew an ellipse object as an end point marker, it wouldn't respect the size

        Dim ApparentSize As PointF = MySpliceZone.MyCursor.MyGraph.GraphPane.GeneralTransform(MySpliceZone.MyCursor.MyGraph.GraphPane.CurveList(0).Points(0).X, MySpliceZone.MyCursor.MyGraph.GraphPane.CurveList(0).Points(0).Y, CoordType.AxisXYScale)
        Dim Point2 As PointF
        Point2.X = ApparentSize.X + 7
        Point2.Y = ApparentSize.Y + 7

        MySpliceZone.MyCursor.MyGraph.GraphPane.ReverseTransform(ApparentSize, ApparentSize.X, ApparentSize.Y)
        MySpliceZone.MyCursor.MyGraph.GraphPane.ReverseTransform(Point2, Point2.X, Point2.Y)
        Dim Width As Double = Point2.X - ApparentSize.X
        Dim Height As Double = ApparentSize.Y - Point2.Y

        If IsCursorOn() Then
            Width = Width * 2
            Height = Height * 2
        End If

        With ZedGraphObject.Location
            ' This centres the ellipse on Location, since X is its left edge and Y is its top
            ' edge.
            .X = Location.X - Width / 2
            .Y = Location.Y + Height / 2
            .Width = Width
            .Height = Height
        End With

    End Sub
End Class
