' Draws a small overview of a trace in its own ZedGraph control. A box outlines the region the
' main graph is zoomed to, and two vertical lines mirror the main graph's A and B cursors. All
' positions are read from frmMain.OTDR.Graph. Scale sizes the control and docks it at the top
' right of the main graph, and it takes the full X range from the primary trace's curve.
' RefreshZoomWindow copies the main graph's visible range into the box, and RefreshCursors copies
' the cursor positions. Refresh runs these steps in that order and then repaints.
Imports ZedGraph

Public Class Class_OTDR_Map

    Public GraphControl As ZedGraphControl
    Public ViewWindow As BoxObj
    ''' <summary>
    ''' The array's upper bound is 2, but only the first two slots are filled and used.
    ''' </summary>
    Public Cursors(2) As Class_OTDR_Cursor

    Public Sub New(ByRef zg As ZedGraphControl)
        GraphControl = zg
        New_InitializeCommon()
    End Sub

    Public Sub New_InitializeCommon()
        GraphControl.Visible = False
        ' This starting box position is overwritten by RefreshZoomWindow once the main graph
        ' exists.
        ViewWindow = New BoxObj(0, 40, 4.14, 40, Color.Black, Color.Empty)
        Cursors(0) = New Class_OTDR_Cursor(GraphControl, Color.Blue, "A")
        Cursors(1) = New Class_OTDR_Cursor(GraphControl, Color.Red, "B")
        ViewWindow.Border.IsVisible = True
        ViewWindow.IsVisible = True
        GraphControl.BorderStyle = BorderStyle.FixedSingle
        With GraphControl.GraphPane
            .XAxis.IsVisible = False
            .YAxis.IsVisible = False
            .Legend.IsVisible = False
            .Margin.Top = 0
            .Margin.Left = 0
            .Margin.Bottom = 2
            .Margin.Right = 2
            .Border.IsVisible = False
            .Title.IsVisible = False
            .Y2Axis.IsVisible = False
            .X2Axis.IsVisible = False
        End With
        ' The list is cleared before adding, so a second call does not leave duplicate box or
        ' cursor objects.
        GraphControl.GraphPane.GraphObjList.Clear()
        GraphControl.GraphPane.GraphObjList.Add(ViewWindow)
        GraphControl.GraphPane.GraphObjList.Add(Cursors(0).Line)
        GraphControl.GraphPane.GraphObjList.Add(Cursors(1).Line)
        Scale()
    End Sub

    Public Sub RemoveCurve(ByRef CurveItem As CurveItem)
        GraphControl.GraphPane.CurveList.Remove(CurveItem)
    End Sub

    Private Sub Scale()
        If frmMain.OTDR IsNot Nothing Then
            ' Size and position follow the main graph. A 1000 by 600 main graph gives a 283 by 165
            ' map placed at (717, 0), the main graph's top right corner.
            GraphControl.Width = CInt(frmMain.OTDR.Graph.GraphControl.Width * 0.283F)
            GraphControl.Height = CInt(frmMain.OTDR.Graph.GraphControl.Height * 0.275F)
            GraphControl.Location = New Point(frmMain.OTDR.Graph.GraphControl.Width - GraphControl.Width, 0)
            If frmMain.OTDR Is Nothing Then
                GraphControl.GraphPane.XAxis.Scale.Min = 0
                GraphControl.GraphPane.XAxis.Scale.Max = 1
            ElseIf frmMain.OTDR.Graph Is Nothing Then
                GraphControl.GraphPane.XAxis.Scale.Min = 0
                GraphControl.GraphPane.XAxis.Scale.Max = 1
            ElseIf frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then
                GraphControl.GraphPane.XAxis.Scale.Min = 0
                GraphControl.GraphPane.XAxis.Scale.Max = 1
            Else
                ' The curve is found by a label equal to the primary trace's file path. When no
                ' curve matches, the X range falls back to 0 to 1. Otherwise it runs from the
                ' first point's X to the last point's X.
                Dim c As CurveItem = GraphControl.GraphPane.CurveList(frmMain.OTDR.Graph.PrimaryTrace.FilePath)
                If c Is Nothing Then
                    GraphControl.GraphPane.XAxis.Scale.Min = 0
                    GraphControl.GraphPane.XAxis.Scale.Max = 1
                Else
                    GraphControl.GraphPane.XAxis.Scale.Min = c.Points(0).X
                    GraphControl.GraphPane.XAxis.Scale.Max = c.Points(c.Points.Count - 1).X
                End If
            End If
            ' Y is fixed at 0 to 40 and shown without decimals, and the cursor lines take their
            ' height from this range.
            GraphControl.GraphPane.YAxis.Scale.Min = 0
            GraphControl.GraphPane.YAxis.Scale.Max = 40
            GraphControl.GraphPane.YAxis.Scale.Format = "f0"
            GraphControl.GraphPane.AxisChange()
        End If
    End Sub

    Public Sub Refresh()
        Scale()
        RefreshZoomWindow()
        RefreshCursors()
        GraphControl.Refresh()
    End Sub

    Public Sub RefreshCursors()
        If frmMain.OTDR.Graph.PrimaryTrace IsNot Nothing Then
            Cursors(0).Index = frmMain.OTDR.Graph.Cursors(0).Index
            Cursors(1).Index = frmMain.OTDR.Graph.Cursors(1).Index
            Cursors(0).Line.Line.Style = frmMain.OTDR.Graph.Cursors(0).Line.Line.Style
            Cursors(1).Line.Line.Style = frmMain.OTDR.Graph.Cursors(1).Line.Line.Style
            ' The indices come from the main graph's cursors and index the primary curve's points
            ' directly, so they must lie within that curve.
            Dim x1 As Double = frmMain.OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points(CInt(Cursors(0).Index)).X
            Dim x2 As Double = frmMain.OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points(CInt(Cursors(1).Index)).X
            Cursors(0).Line.Location.TopLeft = New PointF(CSng(x1), CSng(GraphControl.GraphPane.YAxis.Scale.Min))
            Cursors(1).Line.Location.TopLeft = New PointF(CSng(x2), CSng(GraphControl.GraphPane.YAxis.Scale.Min))
            Cursors(0).Line.Location.Height = GraphControl.GraphPane.YAxis.Scale.Max - GraphControl.GraphPane.YAxis.Scale.Min
            Cursors(1).Line.Location.Height = GraphControl.GraphPane.YAxis.Scale.Max - GraphControl.GraphPane.YAxis.Scale.Min
        End If
    End Sub

    Private Sub RefreshZoomWindow()
        If frmMain.OTDR IsNot Nothing AndAlso frmMain.OTDR.Graph IsNot Nothing Then
            ' The box's Y is the main graph's Y maximum and its height is the visible Y span, so
            ' it frames the main graph's current view in map coordinates.
            ViewWindow.Location.X = frmMain.OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min
            ViewWindow.Location.Y = frmMain.OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max
            ViewWindow.Location.Width = frmMain.OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max - frmMain.OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min
            ViewWindow.Location.Height = frmMain.OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max - frmMain.OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Min
        End If
    End Sub

End Class
