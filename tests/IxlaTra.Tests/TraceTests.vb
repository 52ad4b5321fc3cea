Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Opening and closing traces, cursors, loss modes, zoom, IOR, dB offset, units and the
''' Measurements tab, on .sor files that BriveDex makes from test uploads (events at points 2000,
''' 4000 and 6000, 0.5 m a point), through frmMain's default instance as the program uses it.
''' </summary>
Public Class TraceTests


    ''' <summary>A fresh folder with a 1550 nm and a 1310 nm trace; the main form shown, empty, in km.</summary>
    Private Shared Function Start() As String()
        Dim folder = BriveDexUploads.NewFolder()
        Dim paths As New List(Of String)
        For Each f In {19341, 22885}
            paths.Add(BriveDexUploads.WriteSor(folder, f & ".sor", BriveDexUploads.OtdrUpload(frequency:=f)))
        Next
        Main.ClearTraces()
        IxlaTra.My.MySettings.Default.Units = UoM.Unit.KILOMETERS
        IxlaTra.My.MySettings.Default.LossMode = "2Point"
        Return paths.ToArray
    End Function

    Private Shared Function Measured(table As Integer, row As Integer) As String
        Return Main.OTDR.MeasurementTab.Tables(table).cells(1)(row).text
    End Function

    <Fact>
    Public Sub TwoTracesOpenAsPrimaryAndSecondaryAndCloseSavingTheCursors()
        Dim p = Start()
        Assert.True(Main.LoadTelcordiaTraceFromPath(p(0)))
        Assert.True(Main.LoadTelcordiaTraceFromPath(p(1)))
        Dim g = Main.OTDR.Graph
        Assert.Equal(p(0), g.PrimaryTrace.FilePath)
        Assert.Equal(p(1), g.SecondaryTrace.FilePath)
        Assert.Equal(Drawing.Color.Red, g.GraphControl.GraphPane.CurveList(p(0)).Color)
        Assert.Equal(Drawing.Color.Blue, g.GraphControl.GraphPane.CurveList(p(1)).Color)
        Assert.NotNull(Main.OTDR.Map.GraphControl.GraphPane.CurveList(p(1)))

        g.ActiveCursorIndex = 2000
        g.Handles_Cursor_Moved()
        Main.UnloadTraceFromGraph(g.PrimaryTrace)
        Assert.Equal(p(1), g.PrimaryTrace.FilePath)
        Assert.Equal(1, g.LoadedTraces.Count)
        Dim saved As New OTDR_Trace_Class(p(0))
        saved.Load()
        Assert.Equal(2000, saved.CursorAIndex)
    End Sub

    <Fact>
    Public Sub CursorsMoveByKeysAndScrollBarAndTheMeasurementsFollow()
        Dim p = Start()
        Main.LoadTelcordiaTraceFromPath(p(0))
        Dim g = Main.OTDR.Graph
        ' Enter moves the active cursor to the next event past it.
        g.ActiveCursorIndex = 600
        g.OTDR_Graph_KeyDown(New KeyEventArgs(Keys.Enter))
        Assert.Equal(2000.0, g.Cursors(0).Index)
        Assert.Equal("Cursor A = 0.295 dB at 1.0162 Km", Main.Label_CursorA.Text)

        g.ChangeActiveCursor()
        Main.HScrollBar1_Scroll(Nothing, New ScrollEventArgs(ScrollEventType.ThumbPosition, 4919))
        g.OTDR_Graph_KeyDown(New KeyEventArgs(Keys.Right))
        Assert.Equal(4920.0, g.Cursors(1).Index)
        Assert.Equal("1.0162 Km", Measured(0, 0))
        Assert.Equal("2.4999 Km", Measured(0, 1))
        Assert.Equal("1.4837 Km", Measured(0, 2))
        ' 29.5 dB at the splice, 28.708 dB at point 4920.
        Assert.Equal("0.792 dB", Measured(1, 2))
        Assert.Equal("0.534dB", Measured(1, 3))

        ' Past the last event Enter wraps to the first item, the span that the loader puts before
        ' the splice.
        g.ActiveCursorIndex = 7000
        g.OTDR_Graph_KeyDown(New KeyEventArgs(Keys.Enter))
        Assert.Equal(30.0, g.Cursors(1).Index)

    End Sub

    <Fact>
    Public Sub SpliceModesMeasureTheSpliceAndZoomShowsTheMap()
        Dim p = Start()
        Main.LoadTelcordiaTraceFromPath(p(0))
        Dim g = Main.OTDR.Graph
        g.ActiveCursorIndex = 2000
        IxlaTra.My.MySettings.Default.LossMode = "Splice"
        g.Handles_Cursor_Moved()
        ' Zone averages 29.8016 and 29.4968, less 64 points x 0.508 m x SpliceSlopeAdjust.
        Assert.Equal(0.295, g.Cursors(0).Loss, 3)
        ' At point 10 the zone 64 points before the cursor starts before the trace.
        Dim err = ""
        Main.CalculateSpliceLoss(10, err)
        Assert.Equal("N/A", err)
        IxlaTra.My.MySettings.Default.LossMode = "LSA"
        Assert.Equal(0.282, Main.GetLSALossAt(2000), 3)

        Main.ChangeZoom(4, 4)
        Assert.True(Main.OTDR.Map.GraphControl.Visible)
    End Sub

    <Fact>
    Public Sub IorAndUnitsReloadTheDistancesAndOffsetOnlyMovesTheCurve()
        Dim p = Start()
        Main.LoadTelcordiaTraceFromPath(p(0))
        Main.LoadTelcordiaTraceFromPath(p(1))
        Dim g = Main.OTDR.Graph
        g.ActiveCursorIndex = 2000
        g.Handles_Cursor_Moved()

        Main.TSB_IOR_Box.Text = "1.5"
        GetType(frmMain).GetMethod("ChangeIOR", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, Nothing)
        ' Distance is index x 0.5 m x 1.499 / (IOR + 0.0001).
        Assert.Equal("0.9993 Km", Measured(0, 0))
        ' The views keep only the primary trace, and so does the list of loaded traces.
        Assert.Equal(1, g.LoadedTraces.Count)
        Dim onDisk As New OTDR_Trace_Class(p(0))
        onDisk.Load()
        Assert.Equal(1.5, CDbl(onDisk.IOR), 3)

        Main.ChangeDistanceUnit(UoM.Unit.KILOMETERS, UoM.Unit.KILOFEET)
        Assert.Equal(UoM.Unit.KILOFEET, IxlaTra.My.MySettings.Default.Units)
        Assert.True(Main.TSB_Unit_Kf.Checked)
        Assert.Equal("Cursor A = 0.295 dB at 3.2784 Kf", Main.Label_CursorA.Text)

        ' The curve is made longer than 32767 points, and the offset reaches its last point too.
        Dim curve = CType(g.PrimaryTraceCurve.Points, ZedGraph.PointPairList)
        For i = curve.Count To 39999
            curve.Add(curve(i - 1).X + curve(1).X, 2.0)
        Next
        Main.TSB_DBOffset_Box.Text = "5"
        Main.OTDR_ToolBarClick_DBOffset(Nothing, New KeyEventArgs(Keys.Enter))
        Assert.Equal(35.0, g.PrimaryTraceCurve.Points(0).Y, 3)
        Assert.Equal(7.0, g.PrimaryTraceCurve.Points(39999).Y, 3)
        onDisk = New OTDR_Trace_Class(p(0))
        onDisk.Load()
        Assert.Equal(30.0, onDisk.ZedGraph.PointList(0).Y, 3)
        Main.ChangeDistanceUnit(UoM.Unit.KILOFEET, UoM.Unit.KILOMETERS)
        Main.UnloadTraceFromGraph(g.PrimaryTrace)
        Assert.Null(g.PrimaryTrace)
    End Sub

End Class
