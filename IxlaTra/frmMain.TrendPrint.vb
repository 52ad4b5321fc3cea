' Draws the sections of the trend-style OTDR certification report onto the page of a
' PrintPageEventArgs: the header block, the connector images, the trace overview and the page
' footer. The sections share one Struct_PrintVars passed ByRef. printVars.cursor.Y is the vertical
' drawing position: a section starts there and writes back the position below what it drew, so the
' next section continues from it. Each section also sets its own flag under printVars.printed once
' it has run. The header stores the table row height in printVars.cellHeight. The footer is placed
' against the bottom margin and never reads or moves the cursor.
Imports IxlaTra.Class_OTDR
Imports System.Drawing.Printing
Imports MyToolbox
Imports IxlaTra.My.Resources

Partial Public Class frmMain
    Inherits Form



#Region "Main Menu Functions"

    ''' <summary>
    ''' Draws the two connector images side by side under a caption and advances the cursor past
    ''' them.
    ''' </summary>
    Sub OTDR_PrintScopeImages_Trend(e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As frmMain.Struct_PrintVars)
        ' When neither image exists, the section counts as printed but nothing is drawn and the
        ' cursor stays where it was.
        If OTDR.ScopeTab.ScopeImage.Image Is Nothing And OTDR.ScopeTab.ScopeImage2.Image Is Nothing Then
            printVars.printed.scopeImages = True
            Exit Sub
        End If
        Dim x As Integer = e.MarginBounds.Left
        Dim y As Integer = printVars.cursor.Y

        Dim img1 As System.Drawing.Image = OTDR.ScopeTab.ScopeImage.Image
        Dim img2 As System.Drawing.Image = OTDR.ScopeTab.ScopeImage2.Image
        ' The black brush is used only for the caption and is disposed right after it.
        Dim med_scopeFont As New SolidBrush(Color.FromArgb(0, 0, 0))

        e.Graphics.DrawString("Connector Images", printVars.subtitleFont, med_scopeFont, x, y)
        med_scopeFont.Dispose()
        y += 40

        x = e.MarginBounds.Left
        Dim widthRatio As Single
        Dim heightRatio As Single
        ' Each image is stretched into a fixed 300 by 228 box, whatever its own aspect ratio.
        Dim renderWidth As Integer = 300
        Dim renderHeight As Integer = 228
        If img1 IsNot Nothing Then
            widthRatio = img1.Width
            heightRatio = img1.Height
            e.Graphics.DrawImage(img1, x, y, renderWidth, renderHeight)
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(x, y, renderWidth, renderHeight))
        End If

        ' The second box is right-aligned, so its right edge meets the right margin. With margins
        ' at 100 and 750, the boxes span 100 to 400 and 450 to 750; a margin width under 600 makes
        ' them overlap.
        x = e.MarginBounds.Right - renderWidth
        ' An exception while drawing the second image is caught, so the cursor and the printed
        ' flag are still updated.
        Try
            If img2 IsNot Nothing Then
                widthRatio = img2.Width
                heightRatio = img2.Height
                renderWidth = 300
                renderHeight = 228
                e.Graphics.DrawImage(img2, x, y, renderWidth, renderHeight)
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(x, y, renderWidth, renderHeight))
            End If
        Catch ex As Exception

        End Try


        ' 258 is the 228 image height plus a 30-unit gap. The cursor moves by this amount even
        ' when only one image was drawn.
        y += 258
        printVars.cursor.Y = y
        printVars.printed.scopeImages = True
    End Sub

    ''' <summary>
    ''' The trend report's overview is the trace overview of the single-trace report.
    ''' </summary>
    Sub OTDR_PrintOverview_Trend(e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As frmMain.Struct_PrintVars)
        OTDR_PrintOverview(e, printVars)
    End Sub

    ''' <summary>
    ''' Draws the report header: a logo, a pass or fail mark, the title, a bordered table of trace
    ''' details and a notes box. It advances the cursor below all of them.
    ''' </summary>
    Sub OTDR_PrintHeader_Trend(e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As frmMain.Struct_PrintVars)
        Dim cellWidth As Double
        ' Each label holds "caption: value". Except for label 0, the labels are laid out two per
        ' row in index order, left cell first.
        Dim labels(0 To 11) As String

        labels(0) = str_Company_Name & ": " & OTDR.Graph.PrimaryTrace.Header.Company
        labels(1) = str_Customer & ": " & OTDR.Graph.PrimaryTrace.Header.Customer
        labels(2) = str_Test_Date & ": " & OTDR.Graph.PrimaryTrace.Header.TestDate
        labels(3) = str_Operator & ": " & OTDR.Graph.PrimaryTrace.Header.OperatorName
        labels(4) = str_Model_Number & ": " & OTDR.Graph.PrimaryTrace.TrendData.ModelNumber
        labels(5) = str_Fiber_Type & ": " & OTDR.Graph.PrimaryTrace.Header.FiberType
        labels(6) = str_Serial_Number & ": " & OTDR.Graph.PrimaryTrace.TrendData.SerialNumber
        labels(7) = str_Cable_Type & ": " & OTDR.Graph.PrimaryTrace.Header.CableType
        labels(8) = str_Cable_ID & ": " & OTDR.Graph.PrimaryTrace.Header.CableID
        labels(9) = str_Location_From & ": " & OTDR.Graph.PrimaryTrace.Header.LocationFrom
        labels(10) = str_Fiber_ID & ": " & OTDR.Graph.PrimaryTrace.Header.FiberID
        labels(11) = str_Location_To & ": " & OTDR.Graph.PrimaryTrace.Header.LocationTo
        ' These three values share their own row, between the serial-number row and the cable-ID
        ' row.
        Dim SWVersion As String = str_Version & ": " & OTDR.Graph.PrimaryTrace.TrendData.VersionNumber
        Dim calDate As String = str_Calibration_Date & ": " & OTDR.Graph.PrimaryTrace.TrendData.CalibrationDate
        Dim testStandard As String = str_Test_Standard & ": " & OTDR.Graph.PrimaryTrace.TrendData.TestStandard

        Dim x As Integer = e.MarginBounds.Left
        Dim y As Integer = printVars.cursor.Y
        ' Half and quarter widths of the printable area are used to size the table cells.
        cellWidth = (e.MarginBounds.Right - e.MarginBounds.Left) / 2
        Dim small_cellWidth As Double = (e.MarginBounds.Right - e.MarginBounds.Left) / 4

        ' A custom logo is loaded from a fixed path under the user's Documents folder. If that
        ' file is absent, the bundled resource image is drawn at its natural size.
        If IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\PriteNor v2\Logo\logo") Then
            Try
                Using logo As New Bitmap(My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\PriteNor v2\Logo\logo")
                Dim logoWidth As Object = logo.Width
                Dim logoHeight As Object = logo.Height
                ' The logo keeps its aspect ratio at a height of 30. For example, a 200 by 100
                ' logo gives a scaleFactor of 2 and is drawn at 60 by 30.
                Dim scaleFactor As Double = logoWidth / logoHeight
                logoHeight = 30
                logoWidth = Convert.ToInt32(30 * scaleFactor)
                e.Graphics.DrawImage(logo, e.MarginBounds.Left, e.MarginBounds.Top, logoWidth, logoHeight)
                End Using

            Catch ex As Exception
                ' If the logo cannot be loaded or drawn, the bundled image is used instead.
                e.Graphics.DrawImage(My.Resources.trendPrintFooterS, e.MarginBounds.Left, e.MarginBounds.Top, My.Resources.trendPrintFooterS.Size.Width, My.Resources.trendPrintFooterS.Size.Height)
            End Try
        Else
            e.Graphics.DrawImage(My.Resources.trendPrintFooterS, e.MarginBounds.Left, e.MarginBounds.Top, My.Resources.trendPrintFooterS.Size.Width, My.Resources.trendPrintFooterS.Size.Height)
        End If

        ' The status mark is placed 50 units left of the right margin, at the top margin.
        If printVars.trace.Pass = True Then
            e.Graphics.DrawImage(My.Resources.passCheck, e.MarginBounds.Right - 50, e.MarginBounds.Top)
        Else
            e.Graphics.DrawImage(My.Resources.failX, e.MarginBounds.Right - 50, e.MarginBounds.Top)
        End If

        ' The logo and the status mark are placed at the top margin, while the text starts 45
        ' units below the cursor. The two line up only when the cursor starts at the top margin.
        y += 45
        Dim time_fontBrush As New SolidBrush(Color.FromArgb(20, 60, 144))
        e.Graphics.DrawString(str_OTDR_Certification_Report, printVars.subtitleFont, time_fontBrush, x, y)
        time_fontBrush.Dispose()
        y += 40


        ' The row height is the measured height of the first label, wrapped to the margin width,
        ' plus 7 units of padding. Each cell's text rectangle is inset 3 units from the top and is
        ' 6 units shorter than the cell, and the centred line alignment places the text vertically
        ' within it.
        printVars.cellHeight = e.Graphics.MeasureString(labels(0), printVars.printFont, e.MarginBounds.Width).Height + 7
        Dim sf As New StringFormat()
        sf.Alignment = StringAlignment.Near
        sf.LineAlignment = StringAlignment.Center
        ' Text too long for its cell is cut at a word boundary and ends with an ellipsis.
        sf.Trimming = StringTrimming.EllipsisWord
        Dim boldFont As New Font(printVars.printFont, FontStyle.Bold)
        Dim regularFont As New Font(printVars.printFont, FontStyle.Regular)


        ' The file-name row spans the full width and uses the bold font.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight))
        e.Graphics.DrawString(str_File & ": " & IO.Path.GetFileName(printVars.trace.FilePath), boldFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, (e.MarginBounds.Right - e.MarginBounds.Left), printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        ' The company outline spans the full width. The customer cell drawn next covers its right
        ' half, so the row appears split into two cells.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight))
        e.Graphics.DrawString(labels(0), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, (e.MarginBounds.Right - e.MarginBounds.Left), printVars.cellHeight - 6), sf)


        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(1), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, (e.MarginBounds.Right - e.MarginBounds.Left), printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(2), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(3), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(4), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(5), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(6), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(7), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        ' Version and calibration date each take a quarter of the width; the test standard fills
        ' the right half.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, small_cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(SWVersion, regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, small_cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + small_cellWidth, y, small_cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(calDate, regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + small_cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(testStandard, regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(8), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(9), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(10), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + cellWidth, y, cellWidth, printVars.cellHeight))
        e.Graphics.DrawString(labels(11), regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + cellWidth + 2, y + 3, cellWidth, printVars.cellHeight - 6), sf)
        y += printVars.cellHeight

        ' The notes box is three rows tall. It is drawn without the StringFormat, so the text
        ' wraps inside the box rather than being trimmed with an ellipsis.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, y, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight * 3))
        e.Graphics.DrawString(OTDR.Graph.PrimaryTrace.Header.Notes, regularFont, Brushes.Black, New RectangleF(e.MarginBounds.Left, y + 3, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight * 3))
        boldFont.Dispose()
        regularFont.Dispose()
        sf.Dispose()
        ' The 5-unit pull-back and the 30-unit gap together leave 25 units between the notes box
        ' and the next section.
        y += printVars.cellHeight * 3 - 5

        y += 30
        printVars.cursor.Y = y
        printVars.printed.header = True
    End Sub

    ''' <summary>
    ''' Draws the page number, the centred footer image, the file name and the print time along the
    ''' bottom margin.
    ''' </summary>
    Sub OTDR_PrintFooter_Trend(e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars)
        Dim pageText As String = str_Page & ": " & printVars.pageNumber.ToString
        Dim footerWidth As Object = My.Resources.trendPrintFooterS.Size.Width
        Dim footerHeight As Object = My.Resources.trendPrintFooterS.Size.Height

        ' The page number is right-aligned. With a margin width of 650 and a text width of 50, it
        ' starts 600 units in from the left margin.
        e.Graphics.DrawString(pageText, printVars.printFont, Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(pageText, printVars.printFont, e.MarginBounds.Width).Width), e.MarginBounds.Bottom)
        ' The footer image is centred horizontally: with a margin width of 650 and an image width
        ' of 250, it starts 200 units in. Its bottom edge sits 15 units below the bottom margin.
        e.Graphics.DrawImage(My.Resources.trendPrintFooterS, Convert.ToSingle(e.MarginBounds.Left + ((e.MarginBounds.Right - e.MarginBounds.Left - footerWidth) / 2)), e.MarginBounds.Bottom - footerHeight + 15, footerWidth, footerHeight)
        ' The file name sits 12 units above the bottom margin. The print time below it shares a
        ' baseline with the page number.
        e.Graphics.DrawString(str_File & ": " & IO.Path.GetFileName(printVars.trace.FilePath), printVars.printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom - 12)
        e.Graphics.DrawString(str_Printed_on & " " & Date.Now.ToString, printVars.printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
    End Sub


#End Region

End Class
