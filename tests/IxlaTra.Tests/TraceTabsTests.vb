Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Clicks on the Schematic tab and on the overview map, and the Scope tab's connector images, on a
''' .sor file that BriveDex makes from a test upload, through frmMain's default instance.
''' </summary>
Public Class TraceTabsTests


    ''' <summary>A 1550 nm trace in a fresh folder, loaded as the primary trace, in km.</summary>
    Private Shared Function Start() As String
        Dim p = BriveDexUploads.WriteSor(BriveDexUploads.NewFolder(), "fiber.sor", BriveDexUploads.OtdrUpload())
        Main.ClearTraces()
        IxlaTra.My.MySettings.Default.Units = UoM.Unit.KILOMETERS
        IxlaTra.My.MySettings.Default.LossMode = "2Point"
        Main.LoadTelcordiaTraceFromPath(p)
        Return p
    End Function

    <Fact>
    Public Sub SchematicAndMapClicksMoveTheActiveCursor()
        Start()
        Dim g = Main.OTDR.Graph
        Dim item = Main.OTDR.SchematicTab.items.Cast(Of Class_OTDR_Schematic_Tab.SchematicItem).First(Function(i) i._event.Index = 4000)
        Dim centre = New MouseEventArgs(MouseButtons.Left, 1, item.rect.Left + item.rect.Width \ 2, item.rect.Top + item.rect.Height \ 2, 0)
        GetType(frmMain).GetMethod("PictureBox_Schematic_MouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Main.PictureBox_Schematic, centre})
        Assert.Equal(4000.0, g.ActiveCursorIndex)

        ' The map's mouse-down takes the click itself, so ZedGraph starts no zoom drag of its own.
        Main.ChangeZoom(4, 4)
        Dim map = Main.OTDR.Map.GraphControl
        Dim pane = map.GraphPane
        Dim x = pane.GeneralTransform(3.0, 20.0, ZedGraph.CoordType.AxisXYScale)
        Dim down = New MouseEventArgs(MouseButtons.Left, 1, CInt(x.X), CInt(x.Y), 0)
        Assert.True(Main.OTDR_Map_MouseDownEvent(map, down))
        Main.OTDR_Map_MouseUpEvent(map, down)
        Assert.Equal(3.0, g.PrimaryTraceCurve.Points(CInt(g.ActiveCursorIndex)).X, 1)
    End Sub

    <Fact>
    Public Sub ScopeImagesAreSavedInTheSorAndComeBackOnReload()
        Dim p = Start()
        Dim bmp = Path.ChangeExtension(p, ".bmp")
        Using b As New Bitmap(160, 120)
            b.Save(bmp, Imaging.ImageFormat.Bmp)
        End Using
        ' A left click on the first picture, its file dialog answered with the bitmap.
        Dim click = GetType(frmMain).GetMethod("PictureBox_Scope_MouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Answer(Sub() click.Invoke(Main, {Main.PictureBox_Scope, New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0)}), bmp)
        Main.UnloadTraceFromGraph(Main.OTDR.Graph.PrimaryTrace)

        Dim saved As New OTDR_Trace_Class(p)
        saved.Load()
        Assert.Equal(New Size(160, 120), saved.ScopeImage.Size)
        Assert.Null(saved.ScopeImage2)
        Main.OTDR.ScopeTab.ClearImage()
        Main.LoadTelcordiaTraceFromPath(p)
        Assert.Equal(New Size(160, 120), Main.OTDR.ScopeTab.ScopeImage.Image.Size)
    End Sub

End Class
