' Draws the printed report's sections onto a print page: an LTS measurement table, a paged event
' table built from ListView_EventList, an image of the trace graph, and a footer. Every routine
' draws through the page's Graphics and shares one Struct_PrintVars passed ByRef, which carries
' the vertical cursor, fonts, cell height, page width and page number between calls. Each section
' moves cursor.Y down past what it drew and sets its flag in printed once it is complete. The
' event table and the graph return without setting their flag when they do not fit, so they can be
' drawn on a later page. The event table resumes from eventRowPosition.
Imports System
Imports System.IO

Partial Public Class frmMain
    Inherits Form

#Region "Printing"

    ''' <summary>
    ''' Draws a two-part LTS table: 850, 1300 and 1310 nm on the left half and 1490, 1550 and 1625
    ''' nm on the right half, each with absolute, relative and reference values.
    ''' </summary>
    Public Sub OTDR_PrintLTS(ByVal e As Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        ' With no LTS file the section is marked printed and nothing is drawn, so it is not
        ' attempted again on later pages.
        If printVars.trace.LTSFile Is Nothing Then
            printVars.printed.LTS = True
            Exit Sub
        End If

        ' Each string stays Nothing unless a measurement with its wavelength is found below, and
        ' its cell then gets no value text.
        Dim LTS850_Absolute, LTS1300_Absolute, LTS1310_Absolute, LTS1490_Absolute, LTS1550_Absolute, LTS1625_Absolute, _
            LTS850_Relative, LTS1300_Relative, LTS1310_Relative, LTS1490_Relative, LTS1550_Relative, LTS1625_Relative, _
            LTS850_Reference, LTS1300_Reference, LTS1310_Reference, LTS1490_Reference, LTS1550_Reference, LTS1625_Reference As String, _
            Header_tableWidth As Integer

        ' Only measurement slots 0 to 3 are examined, and each is routed to a table cell by its
        ' wavelength value rather than by its position. A slot whose wavelength matches none of
        ' the six is ignored.
        For wavelength_int As Integer = 0 To 3
            ' Absolute and reference values get a " dBm" suffix and relative values a " dB"
            ' suffix.
            If printVars.trace.LTSFile.measurements(wavelength_int).wavelength = 850 Then
                LTS850_Absolute = printVars.trace.LTSFile.measurements(wavelength_int).absolute.ToString & " dBm"
                LTS850_Relative = printVars.trace.LTSFile.measurements(wavelength_int).relative.ToString & " dB"
                LTS850_Reference = printVars.trace.LTSFile.measurements(wavelength_int).reference.ToString & " dBm"
            ElseIf printVars.trace.LTSFile.measurements(wavelength_int).wavelength = 1300 Then
                LTS1300_Absolute = printVars.trace.LTSFile.measurements(wavelength_int).absolute.ToString & " dBm"
                LTS1300_Relative = printVars.trace.LTSFile.measurements(wavelength_int).relative.ToString & " dB"
                LTS1300_Reference = printVars.trace.LTSFile.measurements(wavelength_int).reference.ToString & " dBm"
            ElseIf printVars.trace.LTSFile.measurements(wavelength_int).wavelength = 1310 Then
                LTS1310_Absolute = printVars.trace.LTSFile.measurements(wavelength_int).absolute.ToString & " dBm"
                LTS1310_Relative = printVars.trace.LTSFile.measurements(wavelength_int).relative.ToString & " dB"
                LTS1310_Reference = printVars.trace.LTSFile.measurements(wavelength_int).reference.ToString & " dBm"
            ElseIf printVars.trace.LTSFile.measurements(wavelength_int).wavelength = 1490 Then
                LTS1490_Absolute = printVars.trace.LTSFile.measurements(wavelength_int).absolute.ToString & " dBm"
                LTS1490_Relative = printVars.trace.LTSFile.measurements(wavelength_int).relative.ToString & " dB"
                LTS1490_Reference = printVars.trace.LTSFile.measurements(wavelength_int).reference.ToString & " dBm"
            ElseIf printVars.trace.LTSFile.measurements(wavelength_int).wavelength = 1550 Then
                LTS1550_Absolute = printVars.trace.LTSFile.measurements(wavelength_int).absolute.ToString & " dBm"
                LTS1550_Relative = printVars.trace.LTSFile.measurements(wavelength_int).relative.ToString & " dB"
                LTS1550_Reference = printVars.trace.LTSFile.measurements(wavelength_int).reference.ToString & " dBm"
            ElseIf printVars.trace.LTSFile.measurements(wavelength_int).wavelength = 1625 Then
                LTS1625_Absolute = printVars.trace.LTSFile.measurements(wavelength_int).absolute.ToString & " dBm"
                LTS1625_Relative = printVars.trace.LTSFile.measurements(wavelength_int).relative.ToString & " dB"
                LTS1625_Reference = printVars.trace.LTSFile.measurements(wavelength_int).reference.ToString & " dBm"
            End If
        Next

        ' The title takes 30 units of height above the table.
        e.Graphics.DrawString("LTS Measurements", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)
        printVars.cursor.Y += 30

        ' The box is four cell heights tall: one header row plus one row for each of the three
        ' wavelengths in each half.
        Header_tableWidth = 653
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y, Header_tableWidth, printVars.cellHeight * 4) 'Headers
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y + printVars.cellHeight, e.MarginBounds.Left + Header_tableWidth, printVars.cursor.Y + printVars.cellHeight)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y + printVars.cellHeight * 2, e.MarginBounds.Left + Header_tableWidth, printVars.cursor.Y + printVars.cellHeight * 2)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y + printVars.cellHeight * 3, e.MarginBounds.Left + Header_tableWidth, printVars.cursor.Y + printVars.cellHeight * 3)

        ' These seven lines split the 653-wide box into eight columns, with boundaries at 0, 75,
        ' 158, 241, 326, 401, 484, 567 and 653 from the left margin. Columns 0 to 3 form the left
        ' half and columns 4 to 7 the right half.
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 75, printVars.cursor.Y, e.MarginBounds.Left + 75, printVars.cursor.Y + printVars.cellHeight * 4)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 158, printVars.cursor.Y, e.MarginBounds.Left + 158, printVars.cursor.Y + printVars.cellHeight * 4)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 241, printVars.cursor.Y, e.MarginBounds.Left + 241, printVars.cursor.Y + printVars.cellHeight * 4)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 326, printVars.cursor.Y, e.MarginBounds.Left + 326, printVars.cursor.Y + printVars.cellHeight * 4)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 401, printVars.cursor.Y, e.MarginBounds.Left + 401, printVars.cursor.Y + printVars.cellHeight * 4)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 484, printVars.cursor.Y, e.MarginBounds.Left + 484, printVars.cursor.Y + printVars.cellHeight * 4)
        e.Graphics.DrawLine(Pens.Black, e.MarginBounds.Left + 567, printVars.cursor.Y, e.MarginBounds.Left + 567, printVars.cursor.Y + printVars.cellHeight * 4)

        ' Text is inset between 5 and 15 units from each column's left line and 3 units down from
        ' the row's top line.
        e.Graphics.DrawString("Wavelength", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 5, printVars.cursor.Y + 3)
        e.Graphics.DrawString("850", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 5, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString("1300", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 5, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString("1310", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 5, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        e.Graphics.DrawString("Absolute", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 90, printVars.cursor.Y + 3)
        e.Graphics.DrawString(LTS850_Absolute, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 90, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString(LTS1300_Absolute, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 90, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString(LTS1310_Absolute, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 90, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        e.Graphics.DrawString("Relative", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 173, printVars.cursor.Y + 3)
        e.Graphics.DrawString(LTS850_Relative, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 173, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString(LTS1300_Relative, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 173, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString(LTS1310_Relative, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 173, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        e.Graphics.DrawString("Reference", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 252, printVars.cursor.Y + 3)
        e.Graphics.DrawString(LTS850_Reference, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 252, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString(LTS1300_Reference, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 252, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString(LTS1310_Reference, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 252, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        ' The right half repeats the left half's layout, with the wavelength column starting at
        ' 326.
        e.Graphics.DrawString("Wavelength", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 331, printVars.cursor.Y + 3)
        e.Graphics.DrawString("1490", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 331, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString("1550", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 331, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString("1625", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 331, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        e.Graphics.DrawString("Absolute", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 416, printVars.cursor.Y + 3)
        e.Graphics.DrawString(LTS1490_Absolute, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 416, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString(LTS1550_Absolute, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 416, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString(LTS1625_Absolute, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 416, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        e.Graphics.DrawString("Relative", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 499, printVars.cursor.Y + 3)
        e.Graphics.DrawString(LTS1490_Relative, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 499, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString(LTS1550_Relative, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 499, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString(LTS1625_Relative, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 499, printVars.cursor.Y + printVars.cellHeight * 3 + 3)

        e.Graphics.DrawString("Reference", printVars.printFont, Brushes.Black, e.MarginBounds.Left + 578, printVars.cursor.Y + 3)
        e.Graphics.DrawString(LTS1490_Reference, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 578, printVars.cursor.Y + printVars.cellHeight + 3)
        e.Graphics.DrawString(LTS1550_Reference, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 578, printVars.cursor.Y + printVars.cellHeight * 2 + 3)
        e.Graphics.DrawString(LTS1625_Reference, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 578, printVars.cursor.Y + printVars.cellHeight * 3 + 3)
        ' The cursor moves down five cell heights: four for the table and one as a gap. With a
        ' cell height of 20 the table is 80 high and the cursor moves 100.
        printVars.cursor.Y += printVars.cellHeight * 5

        ' The flag is set without any check for room on the page, so this section is always
        ' treated as printed after its first call.
        printVars.printed.LTS = True

    End Sub

    ''' <summary>
    ''' Draws one row of the event table, taken from ListView_EventList at eventRowPosition, and
    ''' moves the cursor down one cell height. The caller advances the row position. The row must
    ''' have at least eight subitems, because indexes 1 to 7 are read.
    ''' </summary>
    Public Sub OTDR_PrintEvent(ByVal e As Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        ' The row index is taken from the shared print state, so no row number is passed in.
        Dim item As ListViewItem = ListView_EventList.Items(printVars.eventRowPosition)
        Dim isFail As Boolean = False

        ' Column widths use the same formula as the header row in OTDR_PrintEventTable, so the
        ' row's borders line up under the header. Example with pageWidth 650 and 8 columns: 650/8
        ' = 81.25 rounds to 81, and 40/7 = 5.71 rounds to 6, which gives column_width = 87.
        Dim column_width As Integer = Convert.ToInt32(printVars.pageWidth / ListView_EventList.Columns.Count), _
            colWeight As Integer = Convert.ToInt32(40 / (ListView_EventList.Columns.Count - 1))
        ' Every column is widened by colWeight. The P/F column is later narrowed by 40 +
        ' colWeight, and every later column is shifted left by the same amount, so the row spans
        ' about pageWidth. In the example, 8×87 − 46 = 650.
        column_width += colWeight

        ' Draw cell text
        e.Graphics.DrawString(item.Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + 4, printVars.cursor.Y + 2)

        ' A row whose P/F text equals the Fail resource string is drawn in red, and isFail
        ' remembers this for the colour of the Loss cell.
        If item.SubItems(1).Text = My.Resources.str_Fail Then
            isFail = True
            e.Graphics.DrawString(item.SubItems(1).Text, printVars.printFont, Brushes.Red, e.MarginBounds.Left + column_width * 1 + 4, printVars.cursor.Y + 2)
        Else
            e.Graphics.DrawString(item.SubItems(1).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 1 + 4, printVars.cursor.Y + 2)
        End If

        ' Text in columns 2 to 7 is drawn at column_width×k − 40. That is colWeight to the right
        ' of the shifted border, so the text sits just inside each cell.
        e.Graphics.DrawString(item.SubItems(2).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 2 + -40, printVars.cursor.Y + 2)

        ' "N/A" and empty loss values are printed in black without any numeric comparison.
        If item.SubItems(3).Text = "N/A" Or item.SubItems(3).Text = "" Then
            e.Graphics.DrawString(item.SubItems(3).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 3 + -40, printVars.cursor.Y + 2)
        Else
            ' The last three characters are removed and the rest is compared with the splice
            ' threshold setting. For "0.52 dB", "0.52" is compared. The cell turns red only when
            ' the value exceeds the threshold and the row is also marked Fail. Text shorter than
            ' three characters makes Substring throw.
            If item.SubItems(3).Text.Substring(0, item.SubItems(3).Text.Length - 3) > My.Settings.PassFailThreshSplice And isFail = True Then
                e.Graphics.DrawString(item.SubItems(3).Text, printVars.printFont, Brushes.Red, e.MarginBounds.Left + column_width * 3 + -40, printVars.cursor.Y + 2)
            Else
                e.Graphics.DrawString(item.SubItems(3).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 3 + -40, printVars.cursor.Y + 2)
            End If
        End If

        e.Graphics.DrawString(item.SubItems(4).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 4 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString(item.SubItems(5).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 5 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString(item.SubItems(6).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 6 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString(item.SubItems(7).Text, printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 7 + -40, printVars.cursor.Y + 2)

        ' Draw cell border
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y, column_width, printVars.cellHeight)
        ' The P/F cell is column_width − 40 − colWeight wide, which is 41 in the example. It ends
        ' exactly where the shifted Distance cell begins, at 2×87 − 46 = 128.
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 1, printVars.cursor.Y, column_width - 40 - colWeight, printVars.cellHeight)
        ' Columns 2 to 7 start 40 + colWeight to the left of their unshifted positions, which
        ' closes the gap left by the narrow P/F cell.
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 2 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 3 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 4 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 5 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 6 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 7 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)

        ' The next row is drawn directly below, sharing the border line.
        printVars.cursor.Y += printVars.cellHeight

    End Sub

    ''' <summary>
    ''' Draws the event table title, header row and as many rows as fit on the current page.
    ''' Progress is kept in eventRowPosition, so a later call on the next page continues with a
    ''' "(cont'd)" title and a repeated header.
    ''' </summary>
    Public Sub OTDR_PrintEventTable(ByVal e As Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        ' Too little room is left for the title, the header and one row, so the method returns
        ' without setting the flag and the table waits for the next page. Example: with Bottom
        ' 1050 and cellHeight 20, it skips when cursor.Y is above 965.
        If printVars.cursor.Y > e.MarginBounds.Bottom - 45 - printVars.cellHeight - printVars.cellHeight Then
            Exit Sub
        End If

        ' An empty list counts as a printed table, and no title or header is drawn.
        If ListView_EventList.Items.Count = 0 Then
            printVars.printed.eventTable = True
            Exit Sub
        End If

        ' Once every row has been drawn, any further call only marks the table done.
        If printVars.eventRowPosition >= ListView_EventList.Items.Count Then
            printVars.printed.eventTable = True
            Exit Sub
        End If

        ' This must stay identical to the formula in OTDR_PrintEvent so that header and row
        ' borders align.
        Dim column_width As Integer = Convert.ToInt32(printVars.pageWidth / ListView_EventList.Columns.Count), _
            colWeight As Integer = Convert.ToInt32(40 / (ListView_EventList.Columns.Count - 1))
        column_width += colWeight

        ' Position 0 means this is the first page of the table.
        If printVars.eventRowPosition = 0 Then
            e.Graphics.DrawString("Event Table", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)
        Else
            e.Graphics.DrawString("Event Table (cont'd)", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)
        End If

        printVars.cursor.Y += 30

        ' Draw header cell borders
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 0, printVars.cursor.Y, column_width, printVars.cellHeight)
        ' The header cells use the same offsets as the row cells: a narrowed P/F cell, with every
        ' later cell shifted left by 40 + colWeight.
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 1, printVars.cursor.Y, column_width - 40 - colWeight, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 2 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 3 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 4 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 5 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 6 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left + column_width * 7 + -40 - colWeight, printVars.cursor.Y, column_width, printVars.cellHeight)

        ' Draw Header cell text
        e.Graphics.DrawString("Event #", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 0, printVars.cursor.Y + 2)
        e.Graphics.DrawString("P/F", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 1 + 4, printVars.cursor.Y + 2)
        e.Graphics.DrawString("Distance", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 2 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString("Loss", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 3 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString("Cumulative", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 4 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString("dB/Km", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 5 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString("Reflectance", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 6 + -40, printVars.cursor.Y + 2)
        e.Graphics.DrawString("Type", printVars.printFont, Brushes.Black, e.MarginBounds.Left + column_width * 7 + -40, printVars.cursor.Y + 2)

        printVars.cursor.Y += printVars.cellHeight

        ' The loop index and eventRowPosition advance together, because OTDR_PrintEvent reads the
        ' row to draw from eventRowPosition.
        For row As Integer = printVars.eventRowPosition To ListView_EventList.Items.Count - 1

            ' printVars is passed ByRef, so the cursor moved by OTDR_PrintEvent is seen here.
            OTDR_PrintEvent(e, printVars)
            printVars.eventRowPosition += 1

            ' The method stops when one more row would end below Bottom − cellHeight and rows
            ' remain. With Bottom 1050 and cellHeight 20, it stops once cursor.Y exceeds 1010. The
            ' flag stays unset, so the rest goes on the next page. After the last row the loop
            ' ends normally instead.
            If printVars.cursor.Y + printVars.cellHeight > e.MarginBounds.Bottom - printVars.cellHeight And
                    row < ListView_EventList.Items.Count - 1 Then
                Exit Sub
            End If

        Next

        ' The flag is only reached when the final row has been drawn on this page.
        printVars.printed.eventTable = True
        ' Adds a 20-unit gap below the finished table.
        printVars.cursor.Y += 20

    End Sub

    ''' <summary>
    ''' Draws the trace graph as an image stretched to the page width, with a height of 40% of that
    ''' width. The graph waits for a later page if it does not fit.
    ''' </summary>
    Public Sub OTDR_PrintGraph(ByVal e As Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        ' Example: a pageWidth of 650 gives a graph_height of 260, whatever the on-screen aspect
        ' ratio of the graph.
        Dim graph_height As Integer = Convert.ToInt32(0.4F * printVars.pageWidth),
            graph_image As Image

        ' The graph needs its height plus 50 units below the cursor. Otherwise the method returns
        ' without drawing and the printed flag stays unset.
        If printVars.cursor.Y + graph_height + 50 > e.MarginBounds.Bottom Then
            Exit Sub
        End If

        ' Draw Title
        e.Graphics.DrawString("Trace Graph", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)
        ' The image comes from the clipboard, which replaces whatever the user had copied. Windows
        ' Forms clipboard calls must run on an STA thread. Where the clipboard holds no image (as
        ' under Mono), the same image is taken from the graph itself.
        printVars.cursor.Y += 30

        ' Clear the clipboard for image retrieval
        Clipboard.Clear()
        ' Copy graph to clipboard
        OTDR.Graph.GraphControl.Copy(False)
        ' Retrieve data from the clipboard, store in graph_image
        graph_image = Clipboard.GetImage()
        ' Whichever source supplies the image, it is scaled into the same page rectangle below.
        If graph_image Is Nothing Then graph_image = OTDR.Graph.GraphControl.MasterPane.GetImage()
        ' Draw graph
        e.Graphics.DrawImage(graph_image, e.MarginBounds.Left, printVars.cursor.Y, printVars.pageWidth, graph_height)
        ' The image is disposed right after drawing, because each call obtains a new one.
        graph_image.Dispose()
        ' The border is drawn after the image so that it stays visible on top of the image's
        ' edges.
        e.Graphics.DrawRectangle(Pens.Black, e.MarginBounds.Left, printVars.cursor.Y, printVars.pageWidth, graph_height)

        ' The cursor moves past the graph plus one cell height of spacing.
        printVars.cursor.Y += graph_height + printVars.cellHeight
        printVars.printed.graph = True

    End Sub

    ''' <summary>
    ''' Draws the page number and the source file line just below the bottom margin. It uses no
    ''' cursor and sets no printed flag, so it is drawn for each call.
    ''' </summary>
    Public Sub OTDR_PrintFooter(ByVal e As Printing.PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        Dim PageNumText As String = "Page: " & printVars.pageNumber.ToString

        ' The page number is right-aligned by measuring its width. With Left 100, Width 650 and a
        ' measured width of 50, x = 700. The y position is 20 below the margin bounds' bottom
        ' edge.
        e.Graphics.DrawString(PageNumText, printVars.printFont, Brushes.Black, e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(PageNumText, printVars.printFont, e.MarginBounds.Width).Width), e.MarginBounds.Top + e.MarginBounds.Height + 20)
        ' This line is left-aligned on the same baseline as the page number. DateTime.Today
        ' carries a midnight time, so ToString prints that time in the current culture's format
        ' after the date.
        e.Graphics.DrawString("File: """ & IO.Path.GetFileName(printVars.trace.FilePath) & """ printed on " & DateTime.Today.ToString, printVars.printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top + e.MarginBounds.Height + 20)

    End Sub

#End Region

End Class
