Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO

''' <summary>
''' The OTDR report that Print, Print Preview and Print Batch send out (clsPrintOTDRNew and the
''' OTDR_Print* sections of frmMain's default instance), rendered through a PreviewPrintController
''' as Print Preview does and printed to the printer stand-in's PDF queue, then the rules that
''' move a section to the next page; last the report logo, Help > About and File > Export CSV, with
''' their dialogs answered from a timer.
''' </summary>
Public Class PrintTests

    ''' <summary>
    ''' Writes an upload as a .sor in a new folder and shows frmMain's default instance, whose Load
    ''' builds the OTDR object the report code reads.
    ''' </summary>
    Private Shared Function SorFile(name As String, Optional frequency As Integer = 19341, Optional folder As String = Nothing) As String
        Dim p = BriveDexUploads.WriteSor(If(folder, BriveDexUploads.NewFolder()), name, BriveDexUploads.OtdrUpload(frequency:=frequency))
        Main.ClearTraces()
        Return p
    End Function

    Private Shared Function Preview(report As clsPrintOTDRNew) As PreviewPageInfo()
        Dim controller As New PreviewPrintController
        report.PrintDocument.PrintController = controller
        report.PrintDocument.Print()
        Return controller.GetPreviewPageInfo()
    End Function

    ''' <summary>
    ''' A page of the given margins on a white bitmap, as PrintPage hands it to the sections.
    ''' </summary>
    Private Shared Function Page(margins As Rectangle) As PrintPageEventArgs
        Dim g = Graphics.FromImage(New Bitmap(850, 1100))
        g.Clear(Color.White)
        Return New PrintPageEventArgs(g, margins, New Rectangle(0, 0, 850, 1100), New PageSettings)
    End Function

    Private Shared Function PrintVars(y As Integer) As frmMain.Struct_PrintVars
        Dim v = New clsPrintOTDRNew(New List(Of String)).printVars
        v.trace = Main.OTDR.Graph.PrimaryTrace
        v.pageWidth = 650
        v.cellHeight = 20
        v.cursor.Y = y
        Return v
    End Function

    ''' <summary>
    ''' Prints the report to the "PDF" queue of the printer stand-in, as File > Print does, and
    ''' returns the words of the PDF with their page numbers and boxes in points, as pdftotext
    ''' -bbox gives them. cups-pdf writes the PDF into the PDF folder of the user's passwd home.
    ''' </summary>
    Private Shared Function PrintedWords(report As clsPrintOTDRNew) As List(Of (Page As Integer, Text As String, Left As Double, Top As Double, Right As Double))
        Dim folder = Path.Combine(Run("sh", "-c ""getent passwd $(id -u) | cut -d: -f6""").Trim(), "PDF")
        Dim before = If(Directory.Exists(folder), Directory.GetFiles(folder), {})
        report.PrintDocument.PrinterSettings.PrinterName = "PDF"
        report.PrintDocument.Print()
        For i = 1 To 60
            Threading.Thread.Sleep(500)
            Dim pdf = If(Directory.Exists(folder), Directory.GetFiles(folder).Except(before).FirstOrDefault(), Nothing)
            If pdf Is Nothing Then Continue For
            ' A PDF that cups-pdf is still writing gives no words yet.
            Dim words = Run("pdftotext", "-bbox """ & pdf & """ -").Split({"<page "}, StringSplitOptions.None).Skip(1).SelectMany(
                Function(page, n) System.Text.RegularExpressions.Regex.Matches(page, "xMin=""([\d.]+)"" yMin=""([\d.]+)"" xMax=""([\d.]+)"" yMax=""[\d.]+"">([^<]*)<").Cast(Of System.Text.RegularExpressions.Match).
                    Select(Function(m) (n + 1, m.Groups(4).Value, CDbl(m.Groups(1).Value), CDbl(m.Groups(2).Value), CDbl(m.Groups(3).Value)))).ToList()
            If words.Count = 0 Then Continue For
            File.Delete(pdf)
            Return words
        Next
        Throw New TimeoutException("no PDF in " & folder)
    End Function

    Private Shared Function Run(file As String, arguments As String) As String
        Dim p = Process.Start(New ProcessStartInfo(file, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    <Fact>
    Public Sub PreviewOfThePrimaryTraceHoldsEverySectionAndTheGraphImage()
        Dim sor = SorFile("fiber.sor")
        Assert.True(Main.LoadTelcordiaTraceFromPath(sor))

        Dim report = New clsPrintOTDRNew(sor)
        Dim pages = Preview(report)

        ' Header, overview and events on page 1; the graph and schematic do not fit below them.
        Assert.Equal(2, pages.Length)
        Dim p = report.printVars.printed
        Assert.True(p.header And p.overview And p.LTS And p.eventTable And p.graph And p.schematic)
        Assert.Equal(2, report.printVars.pageNumber)
        ' The trace is drawn red from the graph's own image (the clipboard holds none under Mono),
        ' inside the graph box under the "Trace Graph" title at the top of page 2.
        Dim graphPage = CType(pages(1).Image, Bitmap)
        Dim scale = graphPage.Width / 850.0
        Dim red = 0
        For x = CInt(100 * scale) To CInt(750 * scale) Step 2
            For y = CInt(110 * scale) To CInt(370 * scale) Step 2
                Dim c = graphPage.GetPixel(x, y)
                If c.R > 200 And c.G < 80 And c.B < 80 Then red += 1
            Next
        Next
        Assert.True(red > 50, "red pixels in the graph box: " & red)
    End Sub

    <Fact>
    Public Sub PrintedPageHasItsTextInTheCellsAndInsideTheMarginsAsThePreview()
        Dim sor = SorFile("fiber.sor")
        Assert.True(Main.LoadTelcordiaTraceFromPath(sor))
        Dim report = New clsPrintOTDRNew(sor)
        Dim margins As Rectangle
        AddHandler report.PrintDocument.PrintPage, Sub(sender, e) margins = e.MarginBounds
        Dim words = PrintedWords(report)

        ' 1/100 inch is 0.72 points. The first row of General Information spans 50 to 50 +
        ' cellHeight below the top margin.
        Dim company = words.First(Function(w) w.Text = "Company")
        Assert.InRange(company.Left, margins.Left * 0.72, (margins.Left + 20) * 0.72)
        Assert.InRange(company.Top, (margins.Top + 50) * 0.72, (margins.Top + 50 + report.printVars.cellHeight) * 0.72)
        ' The title line, above the top margin, holds the title and the Fail mark of the sample's
        ' connector, all left of the right margin.
        Dim titleLine = words.Where(Function(w) w.Page = 1 And w.Top < margins.Top * 0.72).ToList()
        Assert.Contains("Fail", titleLine.Select(Function(w) w.Text))
        Assert.All(titleLine, Sub(w) Assert.True(w.Right < margins.Right * 0.72, w.Text & " ends at " & w.Right))
        ' The footer of page 2 sits where that of page 1 does.
        Dim footers = words.Where(Function(w) w.Text = "Page:").ToList()
        Assert.Equal(2, footers.Count)
        Assert.Equal(footers(0).Top, footers(1).Top, 1)
    End Sub

    <Fact>
    Public Sub SelectedFilesPrintOneReportEachWithPagesNumberedAcrossTheJob()
        Dim first = SorFile("a_1310.sor", frequency:=22885)
        Dim second = SorFile("b_1550.sor", folder:=Path.GetDirectoryName(first))

        Dim report = New clsPrintOTDRNew(New List(Of String) From {first, second})
        Assert.Equal(4, Preview(report).Length)
        Assert.Equal(4, report.printVars.pageNumber)
        ' Each page loads its file into frmMain; the last one stays loaded.
        Assert.Equal(second, Main.OTDR.Graph.PrimaryTrace.FilePath)
        Assert.Equal(2, report.traceCollection.Count)
    End Sub

    <Theory>
    <InlineData(690, True)>
    <InlineData(691, False)>
    Public Sub GraphPrintsOnlyWhenTitleGraphAndReserveFitAboveTheBottomMargin(y As Integer, fits As Boolean)
        Assert.True(Main.LoadTelcordiaTraceFromPath(SorFile("fiber.sor")))
        Dim v = PrintVars(y)
        ' 690 + 260 + 50 = 1000, the bottom margin.
        Main.OTDR_PrintGraph(Page(New Rectangle(100, 100, 650, 900)), v)
        Assert.Equal(fits, v.printed.graph)
        Assert.Equal(If(fits, y + 30 + 260 + 20, y), v.cursor.Y)
    End Sub

    <Fact>
    Public Sub EventTableBreaksAcrossPagesAndGoesOnFromTheNextRow()
        Assert.True(Main.LoadTelcordiaTraceFromPath(SorFile("fiber.sor")))
        Dim rows = Main.ListView_EventList.Items.Count
        Assert.Equal(6, rows)
        Dim v = PrintVars(956)

        ' Below 1040 - 45 - 2 * 20 = 955 there is no room for title, header and a row: nothing is
        ' drawn.
        Dim margins As New Rectangle(100, 100, 650, 1040 - 100)
        Main.OTDR_PrintEventTable(Page(margins), v)
        Assert.False(v.printed.eventTable)
        Assert.Equal(956, v.cursor.Y)

        ' Title (30) and header (20) from 900, then rows until the next would pass one cell above
        ' the bottom: 950 + 3 rows = 1010, and 1010 + 20 > 1040 - 20.
        v.cursor.Y = 900
        Main.OTDR_PrintEventTable(Page(margins), v)
        Assert.False(v.printed.eventTable)
        Assert.Equal(3, v.eventRowPosition)

        v.cursor.Y = 80
        Main.OTDR_PrintEventTable(Page(margins), v)
        Assert.True(v.printed.eventTable)
        Assert.Equal(rows, v.eventRowPosition)
        Assert.Equal(80 + 30 + 20 + 3 * 20 + 20, v.cursor.Y)
    End Sub

    <Fact>
    Public Sub SchematicWaitsForAFreshPageUnlessItIsAtTheTop()
        Assert.True(Main.LoadTelcordiaTraceFromPath(SorFile("fiber.sor")))
        Dim margins As New Rectangle(100, 100, 650, 900)

        Dim low = PrintVars(950)
        Main.OTDR_PrintSchematic(Page(margins), low)
        Assert.False(low.printed.schematic)
        Assert.Equal(950, low.cursor.Y)

        Dim top = PrintVars(100)
        Main.OTDR_PrintSchematic(Page(margins), top)
        Assert.True(top.printed.schematic)
        Assert.True(top.cursor.Y > 130)
    End Sub

    <Fact>
    Public Sub ReportLogoIsStoredOnlyFromAnImageAndCleared()
        Dim folder = Path.GetDirectoryName(SorFile("fiber.sor"))
        Dim logo = Path.Combine(Microsoft.VisualBasic.FileIO.SpecialDirectories.MyDocuments, "PriteNor v2", "Logo", "logo")
        Dim text = Path.Combine(folder, "notes.png")
        File.WriteAllText(text, "not an image")
        Dim png = Path.Combine(folder, "logo.png")
        Call New Bitmap(40, 10).Save(png, Imaging.ImageFormat.Png)

        Dim seen = Answer(Sub() Main.Menu_Features_ReportLogo_Click(Nothing, EventArgs.Empty), text)
        Assert.Equal(2, seen.Count)
        Assert.StartsWith("Error: ", seen(1))
        Assert.False(File.Exists(logo))

        Answer(Sub() Main.Menu_Features_ReportLogo_Click(Nothing, EventArgs.Empty), png)
        Assert.Equal(File.ReadAllBytes(png), File.ReadAllBytes(logo))

        Assert.Equal({"Success: Success"}, Answer(Sub() Main.Menu_Features_ClearReportLogo_Click(Nothing, EventArgs.Empty)))
        Assert.False(File.Exists(logo))
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndTheDisclaimer()
        SorFile("fiber.sor")
        Dim seen = Answer(Sub() Main.Menu_Help_About_Click(Nothing, EventArgs.Empty)).Single()
        ' My.Application.Info.Version is the entry assembly's: the runner's here, IxlaTra's in the
        ' program.
        Assert.StartsWith("About: Version:" & vbCrLf & Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString(), seen)
        Assert.Contains("Disclaimer:" & vbCrLf & "THIS SOFTWARE IS PROVIDED ""AS IS""", seen)
    End Sub

    ''' <summary>
    ''' File > Export CSV writes one "distance,level" line per point of the primary trace, from
    ''' the first point to the last; with no trace loaded it warns and writes nothing.
    ''' </summary>
    <Fact>
    Public Sub ExportCsvWritesEveryPointOfThePrimaryTraceOrWarnsWithoutOne()
        Dim sor = SorFile("fiber.sor")
        Dim csv = Path.ChangeExtension(sor, ".csv")
        Dim export = Sub() Main.Menu_File_Export_CSV(Nothing, EventArgs.Empty)
        Assert.Equal({"Warning: No file selected..."}, Answer(export, csv))
        Assert.False(File.Exists(csv))

        Assert.True(Main.LoadTelcordiaTraceFromPath(sor))
        Answer(export, csv)
        Dim lines = File.ReadAllLines(csv)
        Dim trace As New OTDR_Trace_Class(sor)
        Assert.True(trace.Load())
        Assert.Equal(BriveDexUploads.SamplePoints, lines.Length)
        For Each i In {0, 2000, BriveDexUploads.SamplePoints - 1}
            Dim p = trace.ZedGraph.PointList(i)
            Assert.Equal(p.X.ToString("f4") & "," & p.Y.ToString("f3"), lines(i))
        Next
        Assert.StartsWith("1.0162,", lines(2000))
    End Sub

End Class
