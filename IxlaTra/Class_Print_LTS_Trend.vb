''' <summary>
''' Prints LTS files one per page through a PrintDocument. The caller fills printVars.fileCollection
''' before printing; each PrintPage call removes names from the front of that list until
''' LTS.isLTSFile accepts one. It then loads that file and passes the shared printVars to the four
''' frmMain drawing routines in a fixed order: header, images, measurements, footer. Printing stops
''' once no LTS name is left in the list.
''' </summary>
Public Class Class_Print_LTS_Trend
    Public printVars As frmMain.Struct_PrintVars_LTS
    Public WithEvents Document As New Printing.PrintDocument

    ''' <summary>
    ''' Clears the printed flags, creates the fonts the frmMain routines draw with, and starts
    ''' numbering at page 1, with an empty file list.
    ''' </summary>
    Public Sub New()
        printVars.fileCollection = New List(Of String)
        printVars.printed.header = False
        printVars.printed.LTS = False
        printVars.printed.images = False

        printVars.titleFont = New Font("Microsoft Sans Serif", 30, FontStyle.Regular, GraphicsUnit.Point)
        printVars.printFont = New Font("Microsoft Sans Serif", 8, FontStyle.Regular, GraphicsUnit.Point)
        printVars.subtitleFont = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point)
        printVars.boldFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold, GraphicsUnit.Point)

        printVars.spaceBetweenSubtitleAndHorizontalRule = 20

        printVars.pageNumber = 1
    End Sub

    Private Sub PrintDocument_QueryPageSettings(sender As Object, e As Printing.QueryPageSettingsEventArgs) Handles Document.QueryPageSettings
        ' Margins are in hundredths of an inch, so every side gets half an inch.
        e.PageSettings.Margins = New Printing.Margins(50, 50, 50, 50)
    End Sub

    Private Sub PrintDocument1_BeginPrint(ByVal sender As Object, ByVal e As Printing.PrintEventArgs) Handles Document.BeginPrint
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs) Handles Document.PrintPage
        Dim filename As String = ""

        ' If the list runs out before an LTS name turns up, the page ends with nothing drawn.
        Do
            If printVars.fileCollection.Count = 0 Then
                e.HasMorePages = False
                Exit Sub
            End If

            filename = printVars.fileCollection.Item(0)
            printVars.fileCollection.RemoveAt(0)

        Loop While LTS.isLTSFile(filename) = False

        printVars.file = New LTS(False)
        printVars.file.loadFile(filename)

        ' With 50-unit margins on an 850-wide page, MarginBounds runs from 50 to 800, so pageWidth
        ' is 750.
        printVars.pageWidth = e.MarginBounds.Right - e.MarginBounds.Left
        printVars.cursor.Y = e.MarginBounds.Top

        frmMain.LTS_PrintHeader_Trend(e, printVars)
        frmMain.LTS_PrintImages_Trend(e, printVars)
        frmMain.LTS_PrintMeasurements_Trend(e, printVars)
        frmMain.LTS_PrintFooter_Trend(e, printVars)

        ' More pages are requested only while an LTS name remains; non-LTS names before it are
        ' skipped by the next call.
        If Not printVars.fileCollection.Exists(Function(f) LTS.isLTSFile(f)) Then
            e.HasMorePages = False
        Else
            e.HasMorePages = True
        End If
    End Sub
End Class
