' Prints OTDR trace reports from a list of trace file paths, one trace after another, by calling
' section drawing routines on frmMain and recording which sections are finished in the shared
' printVars structure. BeginPrint copies the path list into printVars and resets the page number,
' event row position and done-flags, so the same object can be printed again. Each PrintPage loads
' the first pending path into the main form when no trace is held, runs every section whose flag
' is still False, then draws the footer. Once graph and schematic are both done, that path is
' dropped and more pages are requested only while paths remain.
Imports System.Drawing.Printing
Imports IxlaTra.frmMain

''' <summary>
''' Draws each page for one trace per path. Each section runs whenever its own flag is False, and
''' the schematic waits for the graph.
''' </summary>
Public Class clsPrintOTDRNew
    Public printVars As Struct_PrintVars
    Public WithEvents PrintDocument As New PrintDocument
    Public traceCollection As New List(Of String)
    ''' <summary>
    ''' The single-path constructor captures the trace already shown on the main form, and
    ''' BeginPrint copies it so the first page uses it without reloading the file. The list
    ''' constructor leaves it Nothing, so the first page loads the first path.
    ''' </summary>
    Public trace As OTDR_Trace_Class

    ''' <summary>
    ''' Takes the main form's current primary trace rather than loading tracePath, so the caller
    ''' must already have that file displayed.
    ''' </summary>
    Public Sub New(ByRef tracePath As String)
        traceCollection.Add(tracePath)

        trace = frmMain.OTDR.Graph.PrimaryTrace

        printVars.printed.header = False
        printVars.printed.overview = False
        printVars.printed.LTS = False
        printVars.printed.eventTable = False
        printVars.printed.linkEvent = False
        printVars.printed.graph = False

        printVars.titleFont = New Font("Microsoft Sans Serif", 30, FontStyle.Regular, GraphicsUnit.Point)
        printVars.printFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        printVars.subtitleFont = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point)
        printVars.boldFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold, GraphicsUnit.Point)

        printVars.spaceBetweenSubtitleAndHorizontalRule = 20
        printVars.xCoordinateOfSchematicImage = 10

        ' pageNumber counts physical pages across all traces and is not reset between traces.
        printVars.pageNumber = 1
        printVars.eventRowPosition = 0

    End Sub

    ''' <summary>
    ''' trace stays Nothing here, so PrintPage loads traceCollection(0) through frmMain before
    ''' drawing.
    ''' </summary>
    Public Sub New(ByRef tracePathList As List(Of String))
        traceCollection.AddRange(tracePathList)

        printVars.printed.header = False
        printVars.printed.overview = False
        printVars.printed.LTS = False
        printVars.printed.eventTable = False
        printVars.printed.linkEvent = False
        printVars.printed.graph = False

        printVars.titleFont = New Font("Microsoft Sans Serif", 30, FontStyle.Regular, GraphicsUnit.Point)
        printVars.printFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        printVars.subtitleFont = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point)
        printVars.boldFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold, GraphicsUnit.Point)

        printVars.spaceBetweenSubtitleAndHorizontalRule = 20
        printVars.xCoordinateOfSchematicImage = 10

        printVars.pageNumber = 1
        printVars.eventRowPosition = 0

    End Sub

    Sub PrintDocument_BeginPrint(sender As Object, e As PrintEventArgs) Handles PrintDocument.BeginPrint
        ' PrintPage consumes this copy with RemoveAt, so the class field keeps the full list for a
        ' later preview or print run.
        printVars.traceCollection = New List(Of String)
        printVars.traceCollection.AddRange(traceCollection)
        ' A previous run ends with printVars.trace set to Nothing, so this restores the captured
        ' trace for the first page.
        printVars.trace = trace
        printVars.pageNumber = 1
        printVars.eventRowPosition = 0

        printVars.printed.header = False
        printVars.printed.overview = False
        printVars.printed.LTS = False
        printVars.printed.eventTable = False
        printVars.printed.linkEvent = False
        printVars.printed.graph = False
        printVars.printed.schematic = False
    End Sub

    Private Sub PrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument.PrintPage
        ' Mono's printer surface works in points and leaves DrawString's position and font size
        ' unconverted, so a printed page is drawn in points scaled back to 1/100 inch. Mono reuses
        ' one Graphics for every page.
        If Type.GetType("Mono.Runtime") IsNot Nothing And Not PrintDocument.PrintController.IsPreview Then
            e.Graphics.PageUnit = GraphicsUnit.Point
            e.Graphics.ResetTransform()
            e.Graphics.ScaleTransform(0.72F, 0.72F)
        End If

        ' An empty path list ends the job after one page with nothing drawn.
        If printVars.traceCollection.Count = 0 Then
            e.HasMorePages = False
            Exit Sub
        End If

        ' Nothing means the current path is not loaded yet. Clearing and loading replaces what the
        ' main form displays, and the new primary trace is read back from it.
        If printVars.trace Is Nothing Then
            frmMain.ClearTraces()
            frmMain.LoadTelcordiaTraceFromPath(printVars.traceCollection(0))
            printVars.trace = frmMain.OTDR.Graph.PrimaryTrace
        End If

        printVars.pageWidth = e.MarginBounds.Right - e.MarginBounds.Left
        ' Starts 20 units above the top margin. The trend class starts exactly at the margin.
        printVars.cursor.Y = e.MarginBounds.Top - 20

        ' Sections run in a fixed order on every page. A section whose flag stays False is tried
        ' again on the next page, and already finished sections are skipped.
        If printVars.printed.header = False Then frmMain.OTDR_PrintHeader(e, printVars)
        If printVars.printed.overview = False Then frmMain.OTDR_PrintOverview(e, printVars)
        If printVars.printed.LTS = False Then frmMain.OTDR_PrintLTS(e, printVars)
        If printVars.printed.eventTable = False Then frmMain.OTDR_PrintEventTable(e, printVars)
        If printVars.printed.graph = False Then frmMain.OTDR_PrintGraph(e, printVars)
        ' The schematic may still run on the same page if the graph finished during this call.
        If printVars.printed.schematic = False And printVars.printed.graph = True Then frmMain.OTDR_PrintSchematic(e, printVars)
        ' The footer is drawn on every page, including each continuation page of one trace.
        frmMain.OTDR_PrintFooter(e, printVars)
        ' Only graph and schematic decide that a trace is complete. linkEvent is reset but never
        ' read here.
        If printVars.printed.graph = True And printVars.printed.schematic = True Then
            printVars.trace = Nothing
            ' Clearing trace makes the next page load the new first path.
            printVars.traceCollection.RemoveAt(0)

            If printVars.traceCollection.Count = 0 Then
                e.HasMorePages = False
                Exit Sub
            Else
                e.HasMorePages = True

                ' Example: with two paths that each fit on one page, page 1 finishes A, drops it
                ' and sets pageNumber to 2. Page 2 loads B, drops it, and the count of 0 ends the
                ' job. Each trace therefore starts on a fresh page.
                printVars.pageNumber += 1

                printVars.printed.header = False
                printVars.printed.scopeImages = False
                printVars.printed.overview = False
                printVars.printed.LTS = False
                printVars.printed.eventTable = False
                printVars.printed.linkEvent = False
                printVars.printed.graph = False
                printVars.printed.schematic = False


                printVars.eventRowPosition = 0
            End If
            Exit Sub
        Else
            ' The current trace continues on another page. Flags are kept, so finished sections
            ' are not redrawn.
            e.HasMorePages = True
            printVars.pageNumber += 1
        End If

    End Sub

End Class


''' <summary>
''' Follows the same per-trace page flow with trend-specific header, overview and footer plus scope
''' images. It uses half-inch margins and has no Mono scaling. Each later section waits until the
''' one before it is done.
''' </summary>
Public Class clsPrintTrend
    Public printVars As Struct_PrintVars
    Public WithEvents PrintDocument As New PrintDocument
    Public traceCollection As New List(Of String)
    Public trace As OTDR_Trace_Class

    Public Sub New(ByRef tracePath As String)
        traceCollection.Add(tracePath)

        ' As in the other class, this assumes the path's trace is already the main form's primary
        ' trace.
        trace = frmMain.OTDR.Graph.PrimaryTrace

        printVars.printed.header = False
        printVars.printed.scopeImages = False
        printVars.printed.overview = False
        printVars.printed.LTS = False
        printVars.printed.eventTable = False
        printVars.printed.linkEvent = False
        printVars.printed.graph = False

        printVars.titleFont = New Font("Microsoft Sans Serif", 30, FontStyle.Regular, GraphicsUnit.Point)
        printVars.printFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        printVars.subtitleFont = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point)
        printVars.boldFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold, GraphicsUnit.Point)

        printVars.spaceBetweenSubtitleAndHorizontalRule = 20
        printVars.xCoordinateOfSchematicImage = 10

        printVars.pageNumber = 1
        printVars.eventRowPosition = 0

    End Sub

    ''' <summary>
    ''' trace stays Nothing, so the first page loads the first path from disk.
    ''' </summary>
    Public Sub New(ByRef tracePathList As List(Of String))
        traceCollection.AddRange(tracePathList)

        printVars.printed.header = False
        printVars.printed.scopeImages = False
        printVars.printed.overview = False
        printVars.printed.LTS = False
        printVars.printed.eventTable = False
        printVars.printed.linkEvent = False
        printVars.printed.graph = False

        printVars.titleFont = New Font("Microsoft Sans Serif", 30, FontStyle.Regular, GraphicsUnit.Point)
        printVars.printFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        printVars.subtitleFont = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point)
        printVars.boldFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold, GraphicsUnit.Point)

        printVars.spaceBetweenSubtitleAndHorizontalRule = 20
        printVars.xCoordinateOfSchematicImage = 10

        printVars.pageNumber = 1
        printVars.eventRowPosition = 0

    End Sub

    Sub PrintDocument_BeginPrint(sender As Object, e As PrintEventArgs) Handles PrintDocument.BeginPrint
        ' This is a separate copy because PrintPage removes finished paths from it.
        printVars.traceCollection = New List(Of String)
        printVars.traceCollection.AddRange(traceCollection)
        printVars.trace = trace
        printVars.pageNumber = 1
        printVars.eventRowPosition = 0

        printVars.printed.header = False
        printVars.printed.scopeImages = False
        printVars.printed.overview = False
        printVars.printed.LTS = False
        printVars.printed.eventTable = False
        printVars.printed.linkEvent = False
        printVars.printed.graph = False
        printVars.printed.schematic = False
    End Sub

    Private Sub PrintDocument_QueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs) Handles PrintDocument.QueryPageSettings
        ' Margins are in hundredths of an inch, so 50 is half an inch. Setting them per page means
        ' e.MarginBounds in PrintPage reflects them.
        e.PageSettings.Margins = New Margins(50, 50, 50, 50)
    End Sub

    Private Sub PrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument.PrintPage
        If printVars.traceCollection.Count = 0 Then
            e.HasMorePages = False
            Exit Sub
        End If

        ' Loading replaces the main form's displayed traces with the path at the head of the list.
        If printVars.trace Is Nothing Then
            frmMain.ClearTraces()
            frmMain.LoadTelcordiaTraceFromPath(printVars.traceCollection(0))
            printVars.trace = frmMain.OTDR.Graph.PrimaryTrace
        End If

        printVars.pageWidth = e.MarginBounds.Right - e.MarginBounds.Left
        ' Unlike the other class, the cursor starts exactly at the top margin.
        printVars.cursor.Y = e.MarginBounds.Top

        If printVars.printed.header = False Then
            ' Pass/fail is computed before the header is drawn. It is recomputed on each page
            ' until the header flag becomes True.
            printVars.trace.DeterminePassFail()
            frmMain.OTDR_PrintHeader_Trend(e, printVars)
        End If
        ' Scope images do not depend on the header flag and are retried on each page until their
        ' own flag is set.
        If printVars.printed.scopeImages = False Then frmMain.OTDR_PrintScopeImages_Trend(e, printVars)
        If printVars.printed.overview = False Then frmMain.OTDR_PrintOverview_Trend(e, printVars)
        ' Each section here requires the previous flag to be True. A section that spills over
        ' therefore pushes every later section to the next page, whereas the other class still
        ' tries later sections on the same page.
        If printVars.printed.overview = True And printVars.printed.LTS = False Then frmMain.OTDR_PrintLTS(e, printVars)
        If printVars.printed.LTS = True And printVars.printed.eventTable = False Then frmMain.OTDR_PrintEventTable(e, printVars)
        If printVars.printed.eventTable = True And printVars.printed.graph = False Then frmMain.OTDR_PrintGraph(e, printVars)
        If printVars.printed.graph = True And printVars.printed.schematic = False Then frmMain.OTDR_PrintSchematic(e, printVars)
        frmMain.OTDR_PrintFooter_Trend(e, printVars)
        ' Completion again depends only on graph and schematic, which the chain above reaches only
        ' after every earlier section is done.
        If printVars.printed.graph = True And printVars.printed.schematic = True Then
            printVars.trace = Nothing
            printVars.traceCollection.RemoveAt(0)

            If printVars.traceCollection.Count = 0 Then
                e.HasMorePages = False
                Exit Sub
            Else
                e.HasMorePages = True

                ' Example: one trace needing two pages runs page 1, then takes the Else branch
                ' with pageNumber 2. Page 2 finishes the trace, and the empty list ends the job.
                printVars.pageNumber += 1

                printVars.printed.header = False
                ' All flags, including schematic, are cleared so the next trace starts from its
                ' header.
                printVars.printed.scopeImages = False
                printVars.printed.overview = False
                printVars.printed.LTS = False
                printVars.printed.eventTable = False
                printVars.printed.linkEvent = False
                printVars.printed.graph = False
                printVars.printed.schematic = False


                printVars.eventRowPosition = 0
            End If
            Exit Sub
        Else
            ' The same trace continues. Its done-flags and eventRowPosition carry over to the next
            ' page.
            e.HasMorePages = True
            printVars.pageNumber += 1
        End If

    End Sub

End Class
