' Draws the sections of a printed trend report onto one print page: a footer, a power meter
' measurement table and up to two connector images. The section methods share one
' Struct_PrintVars_LTS passed ByRef, whose fonts, loaded file and drawing cursor they read. The
' measurements and images sections each start at cursor.Y, so their order of calls sets their
' vertical order on the page. The table method draws the grid and header, then hands each fixed
' wavelength row to the row method, which looks that wavelength up in the file's measurements.
#Region "Imports"
Imports System.IO
Imports System.IO.Ports
Imports System.Math
Imports ZedGraph

Imports Ionic.Zip

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub LTS_PrintFooter_Trend(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars_LTS)
        ' The page label is built once because it is both measured and drawn below.
        Dim pageStr As String = My.Resources.Resources.str_Page & ": " & printVars.pageNumber.ToString

        ' Width and height are Object values, so the centring sums and the DrawImage call below
        ' resolve them late-bound.
        Dim width As Object = My.Resources.Resources.trendPrintFooterS.Size.Width
        Dim height As Object = My.Resources.Resources.trendPrintFooterS.Size.Height

        '------------------- Draw Footer
        '' Draw Page number
        e.Graphics.DrawString(pageStr, printVars.printFont, Brushes.Black, CSng(e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(pageStr, printVars.printFont, e.MarginBounds.Width).Width)), e.MarginBounds.Bottom)
        '' Draw Icon
        e.Graphics.DrawImage(My.Resources.Resources.trendPrintFooterS, CSng(e.MarginBounds.Left + (e.MarginBounds.Right - e.MarginBounds.Left - width) / 2), e.MarginBounds.Bottom - height + 15, width, height)
        ' The file name sits 12 units above the bottom margin, and the print time sits on the
        ' bottom margin itself, so the two stack at the left edge.
        e.Graphics.DrawString(My.Resources.Resources.str_File & ": " & Path.GetFileName(printVars.file.LoadedFilePath), printVars.printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom - 12)
        e.Graphics.DrawString(My.Resources.Resources.str_Printed_on & " " & Date.Now.ToString, printVars.printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
    End Sub

    ''' <summary>
    ''' Draws one body row of the measurement table. The caller supplies the wavelength, the row's
    ''' top edge and the left edges of columns 1 to 4. The wavelength cell uses cursor.X, which the
    ''' table method has already set to the table's left edge. When no measurement matches wl, every
    ''' value string stays empty and only the wavelength is printed.
    ''' </summary>
    Public Sub LTS_PrintMeasurements_Trend_PrintTableRow(ByVal wl As Integer, ByVal rowTop As Integer, ByVal c1 As Integer, ByVal c2 As Integer, ByVal c3 As Integer, ByVal c4 As Integer, ByVal cellWidth As Integer, ByVal cellHeight As Integer, ByVal sf As StringFormat, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars_LTS)
        ' Both fonts are created on every call and disposed at the end, so each row owns its own
        ' fonts.
        Dim regularFont As New Font(printVars.printFont, FontStyle.Regular)
        Dim boldFont As New Font(printVars.printFont, FontStyle.Bold)
        Dim str1, str2, str3, str4 As String

        str1 = ""
        str2 = ""
        str3 = ""
        str4 = ""

        '------------------ Find the measurement made at that specific frequency ------------------------------------
        '' If we find it, update colX strings.
        '' Format: Caption + units.
        For Each row In printVars.file.measurements
            ' Only the first measurement with this wavelength is used, because Exit For stops the
            ' search; any later duplicates are ignored.
            If row.wavelength = wl Then
                ' The value 255 selects the three-value layout (absolute, relative, reference)
                ' that matches the four-column header. Any other value fills the result, loss,
                ' budget and margin columns.
                If printVars.file.testStandard = 255 Then
                    str1 = row.value.ToString & " dBm"
                    str2 = row.relative.ToString("F3") & " dB"
                    str3 = row.reference.ToString & " dBm"
                Else
                    str1 = (If(row.pass = True, "Pass", "Fail"))
                    str2 = row.loss.ToString("f2") & " dB"
                    str3 = row.budget.ToString("f2") & " dB"
                    str4 = row.margin.ToString("f2") & " dB"
                End If
                Exit For
            End If
        Next

        '' Draw at specified row/column (txt is centered vertically)
        e.Graphics.DrawString(wl.ToString, boldFont, Brushes.Black, New RectangleF(printVars.cursor.X + 2, rowTop + 3, cellWidth, cellHeight - 5), sf)
        e.Graphics.DrawString(str1, regularFont, Brushes.Black, New RectangleF(c1 + 2, rowTop + 3, cellWidth, cellHeight - 5), sf)
        e.Graphics.DrawString(str2, regularFont, Brushes.Black, New RectangleF(c2 + 2, rowTop + 3, cellWidth, cellHeight - 5), sf)
        e.Graphics.DrawString(str3, regularFont, Brushes.Black, New RectangleF(c3 + 2, rowTop + 3, cellWidth, cellHeight - 5), sf)
        ' The fifth column exists only when testStandard is not 255, so str4 is drawn only then,
        ' matching the grid.
        If printVars.file.testStandard <> 255 Then
            e.Graphics.DrawString(str4, regularFont, Brushes.Black, New RectangleF(c4 + 2, rowTop + 3, cellWidth, cellHeight - 5), sf)
        End If
        regularFont.Dispose()
        boldFont.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a fixed grid made of one header row and six wavelength rows, with four or five
    ''' 100-unit columns. The grid starts 50 units below the incoming cursor.Y: 30 for the title and
    ''' 20 below the rule.
    ''' </summary>
    Public Sub LTS_PrintMeasurements_Trend(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars_LTS)
        printVars.cursor.X = e.MarginBounds.Left
        Dim holder As New SolidBrush(Color.FromArgb(20, 60, 144))
        e.Graphics.DrawString(My.Resources.Resources.str_Power_Meter_Measurements, printVars.subtitleFont, holder, printVars.cursor.X, printVars.cursor.Y)
        holder.Dispose()
        printVars.cursor.Y += 30

        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y, e.MarginBounds.Right, printVars.cursor.Y)

        '' Create a table to store this info, set up row parameters
        printVars.cursor.Y += 20
        Dim colWidth As Integer = 100 ' << Width of 1 column
        Dim size As SizeF = e.Graphics.MeasureString("0123456789", printVars.printFont, e.MarginBounds.Width)
        ' The row height is the measured text height plus 7. For example, a text height of 15
        ' gives 22-unit rows, so the seven rows span 154 units.
        Dim rowHeight As Integer = CInt(size.Height + 7) ' << Height of 1 row
        Dim col0 As Integer = printVars.cursor.X
        Dim col1 As Integer = col0 + colWidth
        Dim col2 As Integer = col1 + colWidth
        Dim col3 As Integer = col2 + colWidth
        Dim col4 As Integer = col3 + colWidth
        ' row0 to row6 are the top edges of the header and the six wavelength rows; row7 is the
        ' bottom edge of the whole table.
        Dim row0 As Integer = printVars.cursor.Y ' << Most top row
        Dim row1 As Integer = row0 + rowHeight
        Dim row2 As Integer = row1 + rowHeight
        Dim row3 As Integer = row2 + rowHeight
        Dim row4 As Integer = row3 + rowHeight
        Dim row5 As Integer = row4 + rowHeight
        Dim row6 As Integer = row5 + rowHeight
        Dim row7 As Integer = row6 + rowHeight
        Dim totalCols As Integer
        ' totalCols is the table's right edge. It is col0 + 400 for the four-column 255 layout and
        ' col0 + 500 otherwise, so the frame and row lines only reach as far as the visible
        ' columns.
        If printVars.file.testStandard = 255 Then
            totalCols = col3 + colWidth ' << Last displayed column
        Else
            totalCols = col4 + colWidth ' << Last displayed column
        End If

        '' Draw BG of table
        e.Graphics.FillRectangle(Brushes.LightGray, col0, row0, totalCols - col0, rowHeight)
        ' The header row and the wavelength column get a grey background so the labels stand apart
        ' from the values.
        e.Graphics.FillRectangle(Brushes.LightGray, col0, row0, colWidth, row7 - row0)

        '' Draw inner/outer frame
        e.Graphics.DrawRectangle(Pens.Black, col0, row0, totalCols - col0, row7 - row0)
        e.Graphics.DrawLine(Pens.Black, col0, row1, totalCols, row1)
        e.Graphics.DrawLine(Pens.Black, col0, row2, totalCols, row2)
        e.Graphics.DrawLine(Pens.Black, col0, row3, totalCols, row3)
        e.Graphics.DrawLine(Pens.Black, col0, row4, totalCols, row4)
        e.Graphics.DrawLine(Pens.Black, col0, row5, totalCols, row5)
        e.Graphics.DrawLine(Pens.Black, col0, row6, totalCols, row6)

        e.Graphics.DrawLine(Pens.Black, col1, row0, col1, row7)
        e.Graphics.DrawLine(Pens.Black, col2, row0, col2, row7)
        e.Graphics.DrawLine(Pens.Black, col3, row0, col3, row7)
        ' The extra divider at col4 separates Budget from Margin and appears only in the
        ' five-column layout.
        If printVars.file.testStandard <> 255 Then
            e.Graphics.DrawLine(Pens.Black, col4, row0, col4, row7)
        End If

        '' Create a string format object
        Dim sf As New StringFormat()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        ' Each cell is centred both ways, and text that is too long ends in an ellipsis instead of
        ' spilling into the next cell.
        sf.Trimming = StringTrimming.EllipsisWord

        '' Add text to the table
        Dim boldFont As New Font(printVars.printFont, FontStyle.Bold)
        If printVars.file.testStandard = 255 Then
            ' Every cell rectangle is moved 2 right and 3 down and made 5 shorter, so the text
            ' stays clear of the grid lines.
            e.Graphics.DrawString("Wavelength", boldFont, Brushes.Black, New RectangleF(col0 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Absolute", boldFont, Brushes.Black, New RectangleF(col1 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Relative", boldFont, Brushes.Black, New RectangleF(col2 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Reference", boldFont, Brushes.Black, New RectangleF(col3 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
        Else
            e.Graphics.DrawString("Wavelength", boldFont, Brushes.Black, New RectangleF(col0 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Result", boldFont, Brushes.Black, New RectangleF(col1 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Loss", boldFont, Brushes.Black, New RectangleF(col2 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Budget", boldFont, Brushes.Black, New RectangleF(col3 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
            e.Graphics.DrawString("Margin", boldFont, Brushes.Black, New RectangleF(col4 + 2, row0 + 3, colWidth, rowHeight - 5), sf)
        End If

        ' These six wavelengths are fixed rows, so they are printed whether or not the file holds
        ' a measurement for each one.
        LTS_PrintMeasurements_Trend_PrintTableRow(850, row1, col1, col2, col3, col4, colWidth, rowHeight, sf, e, printVars)
        LTS_PrintMeasurements_Trend_PrintTableRow(1300, row2, col1, col2, col3, col4, colWidth, rowHeight, sf, e, printVars)
        LTS_PrintMeasurements_Trend_PrintTableRow(1310, row3, col1, col2, col3, col4, colWidth, rowHeight, sf, e, printVars)
        LTS_PrintMeasurements_Trend_PrintTableRow(1490, row4, col1, col2, col3, col4, colWidth, rowHeight, sf, e, printVars)
        LTS_PrintMeasurements_Trend_PrintTableRow(1550, row5, col1, col2, col3, col4, colWidth, rowHeight, sf, e, printVars)
        LTS_PrintMeasurements_Trend_PrintTableRow(1625, row6, col1, col2, col3, col4, colWidth, rowHeight, sf, e, printVars)
        boldFont.Dispose()
        sf.Dispose()

    End Sub

    ''' <summary>
    ''' Draws up to two framed 240x200 connector images side by side, each with its label above. It
    ''' then moves cursor.Y down past them.
    ''' </summary>
    Public Sub LTS_PrintImages_Trend(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars_LTS)
        Dim img1 As Image = printVars.file.getImage1
        Dim img2 As Image = printVars.file.getImage2
        ' When the file has neither image, the method returns before drawing the heading, so the
        ' whole section and its spacing are left out.
        If img1 Is Nothing And img2 Is Nothing Then
            Exit Sub
        End If

        printVars.cursor.X = e.MarginBounds.Left
        Dim holder As New SolidBrush(Color.FromArgb(20, 60, 144))
        e.Graphics.DrawString("Connector Images", printVars.subtitleFont, holder, printVars.cursor.X, printVars.cursor.Y)
        holder.Dispose()
        printVars.cursor.Y += 30

        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y, e.MarginBounds.Right, printVars.cursor.Y)
        printVars.cursor.Y += 20
        If img1 IsNot Nothing Then
            e.Graphics.DrawString(printVars.file.HeaderInfo.Image1Label, printVars.boldFont, Brushes.Black, printVars.cursor.X, printVars.cursor.Y)
            printVars.cursor.Y += 20
            e.Graphics.DrawImage(img1, printVars.cursor.X, printVars.cursor.Y, 240, 200)
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(printVars.cursor.X, printVars.cursor.Y, 240, 200))
            ' The cursor moves 290 right, which is the 240-unit image plus a 50-unit gap. It also
            ' moves back up 20, so the second label starts level with the first.
            printVars.cursor.X += 290
            printVars.cursor.Y -= 20
        End If

        If img2 IsNot Nothing Then
            e.Graphics.DrawString(printVars.file.HeaderInfo.Image2Label, printVars.boldFont, Brushes.Black, printVars.cursor.X, printVars.cursor.Y)
            printVars.cursor.Y += 20
            e.Graphics.DrawImage(img2, printVars.cursor.X, printVars.cursor.Y, 240, 200)
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(printVars.cursor.X, printVars.cursor.Y, 240, 200))
            ' After the second image the cursor X returns to the left margin for the next section.
            printVars.cursor.X = e.MarginBounds.Left
            printVars.cursor.Y -= 20
        End If
        ' 250 covers the 20-unit label, the 200-unit image and 30 units of space below.
        printVars.cursor.Y += 250
    End Sub
End Class
