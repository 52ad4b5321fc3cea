' Lays out and draws a one-page report of an optical spectrum measurement: a header grid of job
' fields, a print-styled picture of the on-screen spectrum graph, and a two-halves channel table
' of wavelength, frequency and power. Every size on the page comes from the page's margin bounds
' and the channel count in the shared OSAFileData. The graph reaches the page through the
' clipboard, so it has to be restyled and copied before its image is drawn. A second routine draws
' a fixed-size grid of the same header fields at any point the caller gives.
Imports IxlaTra.OSA_Classes
Imports System.Drawing.Printing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports System.Drawing.Drawing2D
Imports ZedGraph
Imports Ionic.Zip
Imports MyToolbox.General_Functions
Imports MyToolbox.Message_Functions
Imports MyToolbox.Database_Functions
Imports MyToolbox.User_Functions
Imports IxlaTra.Class_Functions
Imports MyToolbox.File_IO_Functions

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' PrintPage handler that draws the whole report in one pass and then ends the job, so anything
    ''' that does not fit on this single page is not printed.
    ''' </summary>
    Public Sub OSA_PrintDocument_PrintPage_NoStats(sender As Object, e As PrintPageEventArgs)
        Dim LeftMargin As Integer = e.MarginBounds.Left
        Dim RightMargin As Integer = e.MarginBounds.Right
        Dim TopMargin As Integer = e.MarginBounds.Top
        ' Despite its name, this is the height of the printable area, not a Y position; the table
        ' and header heights below are carved out of it.
        Dim BottomMargin As Integer = e.MarginBounds.Bottom - TopMargin

        ' A pass range box that does not hold a number gives NaN, so no reading is boxed as passing.
        Dim PassMin As Object = If(IsNumeric(PassMinTextBox.Text), CDbl(PassMinTextBox.Text), Double.NaN)
        Dim PassMax As Object = If(IsNumeric(PassMaxTextBox.Text), CDbl(PassMaxTextBox.Text), Double.NaN)

        Dim _Font_TimesNewRoman_10 As New Font("Times New Roman", 10, FontStyle.Regular, GraphicsUnit.Point)
        Dim _Font_Ariel_6 As New Font("Ariel", 6, FontStyle.Regular, GraphicsUnit.Point)
        ' One StringFormat is shared by every text cell: text is vertically centred in each row
        ' and, later, switched to horizontal centring for the table.
        Dim SF As New StringFormat
        SF.Alignment = StringAlignment.Near
        SF.LineAlignment = StringAlignment.Center

        Dim RowHeight As Integer = 15
        ' Height of the channel table: one header row plus one row per pair of channels, because
        ' each row shows two channels side by side. For example, 40 channels give (20 + 1) * 15 =
        ' 315.
        Dim GraphHeight As Integer = ((OSAFileData.NumChannels / 2) + 1) * RowHeight
        Dim SpcGraphAndTable As Integer = 20
        ' Despite its name, this is the horizontal gap between the two table halves and between
        ' the header box and the graph.
        Dim GraphWidth As Integer = 20
        ' Vertical space left after the table and the gap. Worked through with margin bounds 100
        ' to 760 across and 100 to 1000 down, and 40 channels: 900 - 315 - 20 = 565.
        Dim TableHeight As Object = BottomMargin - GraphHeight - SpcGraphAndTable
        ' Width of the header box and of the graph, each taking half the page width less half the
        ' gap. In the example, 660 / 2 - 10 = 320.
        Dim GraphColEachWidth As Integer = (RightMargin - LeftMargin) / 2 - GraphWidth / 2
        Dim ColumnHeight As Integer = 15
        Dim NumberOfColumns As Integer = 6
        ' Despite its name, this becomes the height of the header area below the six field rows.
        ' With the cap that follows, the whole header is at most 90 + 120 = 210 high; in the
        ' example, 565 - 90 = 475 is cut to 120.
        Dim TableWidth As Integer = TableHeight - (ColumnHeight * NumberOfColumns)

        If TableWidth > (ColumnHeight * 8) Then
            TableWidth = ColumnHeight * 8
        End If

        ' Splits the header box into two field columns; in the example, 100 + 160 = 260.
        Dim CenterLineX1 As Integer = LeftMargin + GraphColEachWidth / 2
        Dim HeaderHeight As Object = (ColumnHeight * NumberOfColumns) + TableWidth

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(LeftMargin, TopMargin, GraphColEachWidth, HeaderHeight))
        ' The dividing line stops after the six paired rows, so the Notes row below spans the full
        ' box width.
        e.Graphics.DrawLine(Pens.Black, CenterLineX1, TopMargin, CenterLineX1, TopMargin + (NumberOfColumns * ColumnHeight))
        For i As Integer = 1 To NumberOfColumns
            e.Graphics.DrawLine(Pens.Black, LeftMargin, TopMargin + (ColumnHeight * i), LeftMargin + GraphColEachWidth, TopMargin + (ColumnHeight * i))
        Next
        ' Six rows of paired fields, each cell half the box width, followed by Notes drawn once
        ' across the whole width in the seventh row.
        e.Graphics.DrawString("Job: " & OSAFileData.HeaderData.Description, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin, GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Operator: " & OSAFileData.HeaderData.OperatorName, _Font_Ariel_6, Brushes.Black, New RectangleF(CenterLineX1 + 2, TopMargin, GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Company: " & OSAFileData.HeaderData.Company, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin + (ColumnHeight * 1), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Customer: " & OSAFileData.HeaderData.Customer, _Font_Ariel_6, Brushes.Black, New RectangleF(CenterLineX1 + 2, TopMargin + (ColumnHeight * 1), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Model: " & OSAFileData.HeaderData.Model, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin + (ColumnHeight * 2), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Serial: " & OSAFileData.HeaderData.Serial, _Font_Ariel_6, Brushes.Black, New RectangleF(CenterLineX1 + 2, TopMargin + (ColumnHeight * 2), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Fiber ID: " & OSAFileData.HeaderData.FiberID, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin + (ColumnHeight * 3), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Cable ID: " & OSAFileData.HeaderData.CableID, _Font_Ariel_6, Brushes.Black, New RectangleF(CenterLineX1 + 2, TopMargin + (ColumnHeight * 3), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Fiber Type: " & OSAFileData.HeaderData.FiberType, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin + (ColumnHeight * 4), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Cable Type: " & OSAFileData.HeaderData.CableType, _Font_Ariel_6, Brushes.Black, New RectangleF(CenterLineX1 + 2, TopMargin + (ColumnHeight * 4), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("From: " & OSAFileData.HeaderData.LocationFrom, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin + (ColumnHeight * 5), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("To: " & OSAFileData.HeaderData.LocationTo, _Font_Ariel_6, Brushes.Black, New RectangleF(CenterLineX1 + 2, TopMargin + (ColumnHeight * 5), GraphColEachWidth / 2, ColumnHeight), SF)
        e.Graphics.DrawString("Notes: " & OSAFileData.HeaderData.Notes, _Font_Ariel_6, Brushes.Black, New RectangleF(LeftMargin + 2, TopMargin + (ColumnHeight * 6), GraphColEachWidth, ColumnHeight), SF)

        ' The graph's current pane rectangle is saved so the on-screen layout can be restored
        ' after the print-sized copy is made.
        Dim _RectF_Old As RectangleF = OSA_Graph.MasterPane.Rect
        ' Sizes the pane to fit beside the header box, 10 narrower and 5 shorter than the space it
        ' will be drawn into.
        OSA_Graph.MasterPane.ReSize(e.Graphics, New RectangleF(OSA_Graph.Location.X, OSA_Graph.Location.Y, GraphColEachWidth - 10, (HeaderHeight - 5)))

        ' Print styling: no chart fill, a solid one-unit border, no X axis, and Y labels made
        ' transparent and tiny so only the traces remain. Apart from the chart fill, none of these
        ' settings are undone in this method.
        OSA_Graph.GraphPane.Chart.Fill.IsVisible = False
        OSA_Graph.GraphPane.Border.Style = DashStyle.Solid
        OSA_Graph.GraphPane.Border.Width = 1
        OSA_Graph.GraphPane.XAxis.IsVisible = False
        OSA_Graph.GraphPane.YAxis.MajorTic.IsAllTics = False
        OSA_Graph.GraphPane.YAxis.Scale.FontSpec.FontColor = Color.Transparent
        OSA_Graph.GraphPane.YAxis.Scale.FontSpec.Size = 1
        OSA_Graph.GraphPane.YAxis.Scale.MinorStep = 1000

        OSA_Graph.GraphPane.Margin.Top = 0
        OSA_Graph.GraphPane.Margin.Bottom = 0
        OSA_Graph.GraphPane.Margin.Left = -8
        OSA_Graph.GraphPane.Margin.Right = 0
        ' Every graph object is hidden, and then only PassArea is shown again, so the printed
        ' picture keeps the pass band and drops other overlays.
        For Each _Obj As GraphObj In OSA_Graph.GraphPane.GraphObjList
            _Obj.IsVisible = False
        Next

        PassArea.IsVisible = True

        ' The axes are rescaled under the new size and styling before the copy, and the power
        ' column below reads the resulting Y scale minimum.
        OSA_Graph.GraphPane.AxisChange()
        ' Puts the restyled graph on the clipboard without showing a message; the image is read
        ' back from there a few lines down.
        OSA_Graph.Copy(False)
        ' Restores the pane's on-screen size now that the image has been captured.
        OSA_Graph.MasterPane.ReSize(e.Graphics, _RectF_Old)
        OSA_Graph.GraphPane.Chart.Fill.IsVisible = True


        ' Draws the clipboard image in the right half of the header band, aligned to the right
        ' margin.
        e.Graphics.DrawImage(My.Computer.Clipboard.GetImage, RightMargin - GraphColEachWidth, TopMargin)


        Dim RowHeight2 As Object = 15

        ' Each table half gets the same width as the header box; in the example, (660 - 20) / 2 =
        ' 320.
        Dim HalfOfTableWidth As Integer = (RightMargin - LeftMargin - GraphWidth) / 2

        Dim Col1X As Integer = LeftMargin
        Dim Col2X As Integer = LeftMargin + HalfOfTableWidth
        ' The right half starts after the gap, and its right edge lands on the right margin (760
        ' in the example).
        Dim Col3X As Integer = LeftMargin + HalfOfTableWidth + GraphWidth
        Dim Col4X As Integer = LeftMargin + HalfOfTableWidth + GraphWidth + HalfOfTableWidth

        ' The table starts below the header band and the gap; in the example, 100 + 210 + 20 =
        ' 330.
        Dim TabTopY As Integer = TopMargin + HeaderHeight + SpcGraphAndTable
        ' Despite its name, this is the bottom of the table, where the column dividers end.
        Dim NotesY As Integer = TabTopY + GraphHeight

        ' The channel column takes 16% of a half, and the other three columns take 28% each. In
        ' the example, this gives 51 and 90 (89.6 rounded).
        Dim ChannelWidth As Integer = HalfOfTableWidth * 0.16
        Dim WavelengthWidth As Integer = HalfOfTableWidth * 0.28
        Dim FrequencyWidth As Integer = HalfOfTableWidth * 0.28
        Dim PowerWidth As Integer = HalfOfTableWidth * 0.28

        ' Left edge of each column relative to the start of its half: 0, 51, 141 and 231 in the
        ' example.
        Dim WavelengthOffset As Object = ChannelWidth
        Dim FrequencyOffset As Object = WavelengthOffset + WavelengthWidth
        Dim PowerOffset As Object = FrequencyOffset + FrequencyWidth

        SF.Alignment = StringAlignment.Center

        ' The column-title row of each half is shaded grey before the grid is drawn over it.
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(224, 223, 227)), New Rectangle(Col1X, TabTopY, HalfOfTableWidth, RowHeight))
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(224, 223, 227)), New Rectangle(Col3X, TabTopY, HalfOfTableWidth, RowHeight))
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(Col1X, TabTopY, HalfOfTableWidth, GraphHeight))        'Rectangle around everything
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(Col3X, TabTopY, HalfOfTableWidth, GraphHeight))        'Rectangle around everything
        ' One horizontal line under each row; the last line falls on the table's outer border.
        For i As Integer = 1 To CInt(OSAFileData.NumChannels / 2 + 1)
            e.Graphics.DrawLine(Pens.Black, Col1X, TabTopY + (RowHeight * i), Col2X, TabTopY + (RowHeight * i))       'Horizontal Line
            e.Graphics.DrawLine(Pens.Black, Col3X, TabTopY + (RowHeight * i), Col4X, TabTopY + (RowHeight * i))       'Horizontal Line
        Next

        e.Graphics.DrawLine(Pens.Black, Col1X + WavelengthOffset, TabTopY, Col1X + WavelengthOffset, NotesY)
        e.Graphics.DrawLine(Pens.Black, Col3X + WavelengthOffset, TabTopY, Col3X + WavelengthOffset, NotesY)
        e.Graphics.DrawLine(Pens.Black, Col1X + FrequencyOffset, TabTopY, Col1X + FrequencyOffset, NotesY)
        e.Graphics.DrawLine(Pens.Black, Col3X + FrequencyOffset, TabTopY, Col3X + FrequencyOffset, NotesY)
        e.Graphics.DrawLine(Pens.Black, Col1X + PowerOffset, TabTopY, Col1X + PowerOffset, NotesY)
        e.Graphics.DrawLine(Pens.Black, Col3X + PowerOffset, TabTopY, Col3X + PowerOffset, NotesY)


        ' Column titles are repeated in each half, so both halves read as identical tables.
        e.Graphics.DrawString("Channel", _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X, TabTopY, ChannelWidth, RowHeight), SF)
        e.Graphics.DrawString("Channel", _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X, TabTopY, ChannelWidth, RowHeight), SF)
        e.Graphics.DrawString("Wavelength", _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X + WavelengthOffset, TabTopY, WavelengthWidth, RowHeight), SF)
        e.Graphics.DrawString("Wavelength", _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X + WavelengthOffset, TabTopY, WavelengthWidth, RowHeight), SF)
        e.Graphics.DrawString("Frequency", _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X + FrequencyOffset, TabTopY, FrequencyWidth, RowHeight), SF)
        e.Graphics.DrawString("Frequency", _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X + FrequencyOffset, TabTopY, FrequencyWidth, RowHeight), SF)
        e.Graphics.DrawString("Power", _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X + PowerOffset, TabTopY, PowerWidth, RowHeight), SF)
        e.Graphics.DrawString("Power", _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X + PowerOffset, TabTopY, PowerWidth, RowHeight), SF)

        '' ''Table Contents
        For i As Integer = 1 To CInt(OSAFileData.NumChannels / 2)
            ' Row i shows channel i in the left half and channel i + NumChannels / 2 in the right
            ' half. With 40 channels, row 1 shows channels 1 and 21, and row 20 shows channels 20
            ' and 40.
            If OSAFileData.ITUChannels Then     'Print ITU channels (BL, BC, BS)
                ' The ITU label is formatted with one decimal place, without a leading zero,
                ' without parentheses for negatives and without digit grouping, so 0.5 prints as
                ' ".5".
                e.Graphics.DrawString(FormatNumber(OSA_ArbitraryToITUChannelNum(i), 1, TriState.False, TriState.False, TriState.False), _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X, TabTopY + (RowHeight * i), ChannelWidth, RowHeight), SF)
                e.Graphics.DrawString(FormatNumber(OSA_ArbitraryToITUChannelNum(i + (OSAFileData.NumChannels / 2)), 1, TriState.False, TriState.False, TriState.False), _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X, TabTopY + (RowHeight * i), ChannelWidth, RowHeight), SF)
            Else                                'Print arbitary channel number (auto, 2-131, 25, etc)
                ' Without ITU numbering, the label is just the position in the data arrays.
                e.Graphics.DrawString(i, _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X, TabTopY + (RowHeight * i), ChannelWidth, RowHeight), SF)
                e.Graphics.DrawString(i + (OSAFileData.NumChannels / 2), _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X, TabTopY + (RowHeight * i), ChannelWidth, RowHeight), SF)
            End If

            ' Wavelength is the speed of light in km/s divided by frequency, which gives
            ' nanometres when the frequency is in THz. For example, 193.10 gives 1552.52.
            e.Graphics.DrawString((299792.458 / OSAFileData.Frequency(i)).ToString("f2"), _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X + WavelengthOffset, TabTopY + (RowHeight * i), WavelengthWidth, RowHeight), SF)
            e.Graphics.DrawString((299792.458 / OSAFileData.Frequency(i + (OSAFileData.NumChannels / 2))).ToString("f2"), _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X + WavelengthOffset, TabTopY + (RowHeight * i), WavelengthWidth, RowHeight), SF)
            e.Graphics.DrawString(OSAFileData.Frequency(i).ToString("f2"), _Font_Ariel_6, Brushes.Black, New RectangleF(Col1X + FrequencyOffset, TabTopY + (RowHeight * i), FrequencyWidth, RowHeight), SF)
            e.Graphics.DrawString(OSAFileData.Frequency(i + (OSAFileData.NumChannels / 2)).ToString("f2"), _Font_Ariel_6, Brushes.Black, New RectangleF(Col3X + FrequencyOffset, TabTopY + (RowHeight * i), FrequencyWidth, RowHeight), SF)


            ' The power cell is inset by one unit on each side, so a pass box drawn around its
            ' text stays inside the grid lines.
            Dim tmpRect As Rectangle = New Rectangle(Col1X + PowerOffset + 1, TabTopY + (RowHeight * i) + 1, PowerWidth - 1, RowHeight - 2)
            ' A reading below the printed graph's Y minimum is shown in grey as "< minimum".
            ' Otherwise, a reading strictly between PassMin and PassMax is boxed in green; a value
            ' equal to either limit is not boxed.
            If OSAFileData.GraphDataY(i) < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                e.Graphics.DrawString("< " & OSA_Graph.GraphPane.YAxis.Scale.Min.ToString("f2"), _Font_Ariel_6, Brushes.Gray, tmpRect, SF)
            ElseIf OSAFileData.GraphDataY(i) > PassMin And OSAFileData.GraphDataY(i) < PassMax Then
                e.Graphics.DrawString(OSAFileData.GraphDataY(i).ToString("f2"), _Font_Ariel_6, Brushes.Black, tmpRect, SF)
                e.Graphics.DrawRectangle(New Pen(Color.FromArgb(0, 255, 0)), tmpRect)
            Else
                e.Graphics.DrawString(OSAFileData.GraphDataY(i).ToString("f2"), _Font_Ariel_6, Brushes.Black, tmpRect, SF)
            End If


            ' The right half applies the same three-way choice to the channel paired with this
            ' row.
            tmpRect = New Rectangle(Col3X + PowerOffset + 1, TabTopY + (RowHeight * i) + 1, PowerWidth - 1, RowHeight - 2)
            If OSAFileData.GraphDataY(i + (OSAFileData.NumChannels / 2)) < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                e.Graphics.DrawString("< " & OSA_Graph.GraphPane.YAxis.Scale.Min.ToString("f2"), _Font_Ariel_6, Brushes.Gray, tmpRect, SF)
            ElseIf OSAFileData.GraphDataY(i + (OSAFileData.NumChannels / 2)) > PassMin And OSAFileData.GraphDataY(i + (OSAFileData.NumChannels / 2)) < PassMax Then
                e.Graphics.DrawString(OSAFileData.GraphDataY(i + (OSAFileData.NumChannels / 2)).ToString("f2"), _Font_Ariel_6, Brushes.Black, tmpRect, SF)
                e.Graphics.DrawRectangle(New Pen(Color.FromArgb(0, 255, 0)), tmpRect)

                ' In the right half, a passing reading gets a second green box, inset one more
                ' unit inside the first.
                tmpRect = New Rectangle(Col3X + PowerOffset + 2, TabTopY + (RowHeight * i) + 2, PowerWidth - 3, RowHeight - 4)
                e.Graphics.DrawRectangle(New Pen(Color.FromArgb(0, 255, 0)), tmpRect)
            Else
                e.Graphics.DrawString(OSAFileData.GraphDataY(i + (OSAFileData.NumChannels / 2)).ToString("f2"), _Font_Ariel_6, Brushes.Black, tmpRect, SF)
            End If

        Next

        ' A single call covers the whole report, so the print job ends after this page.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws the header fields as a fixed 500 by 60 grid whose top-left corner is at (x, y), in the
    ''' same units as the print page's coordinates.
    ''' </summary>
    Public Sub OSA_PrintDocument_PrintPage_Header(x As Integer, y As Integer, e As PrintPageEventArgs)
        Dim _Font_Ariel_8 As New Font("Ariel", 8, FontStyle.Regular, GraphicsUnit.Point)

        ' The grid has three 166-wide columns. The first two are split into four 15-high rows, and
        ' the third column is left whole for Notes.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(x + 0, y + 0, 500, 60))
        e.Graphics.DrawLine(Pens.Black, x + 166, y + 0, x + 166, y + 60)
        e.Graphics.DrawLine(Pens.Black, x + 332, y + 0, x + 332, y + 60)
        e.Graphics.DrawLine(Pens.Black, x + 0, y + 15, x + 332, y + 15)
        e.Graphics.DrawLine(Pens.Black, x + 0, y + 30, x + 332, y + 30)
        e.Graphics.DrawLine(Pens.Black, x + 0, y + 45, x + 332, y + 45)
        e.Graphics.DrawLine(Pens.Black, x + 0, y + 60, x + 332, y + 60)

        ' Each text rectangle sits 2 units right of its column line so the text does not touch it.
        e.Graphics.DrawString("Job: " & OSAFileData.HeaderData.Description, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 2, y + 0, 166, 15))
        e.Graphics.DrawString("Company: " & OSAFileData.HeaderData.Company, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 2, y + 15, 166, 15))
        e.Graphics.DrawString("Model: " & OSAFileData.HeaderData.Model, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 2, y + 30, 166, 15))
        e.Graphics.DrawString("Fiber ID: " & OSAFileData.HeaderData.FiberID, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 2, y + 45, 166, 15))
        e.Graphics.DrawString("Operator: " & OSAFileData.HeaderData.OperatorName, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 168, y + 0, 166, 15))
        e.Graphics.DrawString("Customer: " & OSAFileData.HeaderData.Customer, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 168, y + 15, 166, 15))
        e.Graphics.DrawString("Serial: " & OSAFileData.HeaderData.Serial, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 168, y + 30, 166, 15))
        e.Graphics.DrawString("Cable ID: " & OSAFileData.HeaderData.CableID, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 168, y + 45, 166, 15))
        ' Notes gets the full 60-high third column, so longer notes can wrap over several lines
        ' inside it.
        e.Graphics.DrawString("Notes: " & OSAFileData.HeaderData.Notes, _Font_Ariel_8, Brushes.Black, New RectangleF(x + 334, y + 0, 167, 60))
        ' The font is created on each call and disposed of here once all the strings are drawn.
        _Font_Ariel_8.Dispose()
    End Sub

End Class
