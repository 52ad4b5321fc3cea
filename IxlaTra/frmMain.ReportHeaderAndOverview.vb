' Draws the opening sections of a printed trace report onto one page of a PrintPageEventArgs.
' These are a header with identification fields, a pass/fail mark and an optional connector image;
' a trace parameter and pass/fail threshold table with a results summary; and an event schematic.
' Each sub takes the page event and a Struct_PrintVars by reference. It starts drawing at
' printVars.cursor.Y, moves that cursor past what it drew, and sets its own flag in
' printVars.printed. The overview and schematic start wherever the cursor was left, so they follow
' the header's layout. The schematic may return without setting its flag when it cannot fit below
' content already on the page.
Imports System.Drawing.Printing
Imports ZedGraph

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Print a Trace"

    ' Frees the handle that GetHbitmap makes. Mono's gdi32 (libgdiplus) has no DeleteObject, so
    ' it is called only outside Mono.
    <System.Runtime.InteropServices.DllImport("gdi32.dll", EntryPoint:="DeleteObject")>
    Private Shared Function DeletePrintHbitmap(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Lays out a title, a "General Information" subtitle and a table of twelve header fields
    ''' followed by a three-row notes box. With a scope image the table is 300 units narrower and
    ''' the image sits in a framed box at its right. Without one the table spans the full margin
    ''' width. cellHeight is written into printVars, and the cursor ends 30 below the notes box.
    ''' </summary>
    Public Sub OTDR_PrintHeader(ByVal e As PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        ' get the list of the header fields ,eg: company name , customer , fiber ID etc
        Dim s(11) As String
        ' Index order fixes the table layout. The first rows get a full row each, and the
        ' remaining entries are printed in pairs, so s(4) sits beside s(5), s(6) beside s(7), and
        ' so on.
        s(0) = "Company Name: " & OTDR.Graph.PrimaryTrace.Header.Company
        s(1) = "Customer: " & OTDR.Graph.PrimaryTrace.Header.Customer
        s(2) = "Test Date: " & OTDR.Graph.PrimaryTrace.Header.TestDate
        s(3) = "Operator: " & OTDR.Graph.PrimaryTrace.Header.OperatorName
        s(4) = "Model Number: " & OTDR.Graph.PrimaryTrace.Header.ModelNumber
        s(5) = "Fiber Type: " & OTDR.Graph.PrimaryTrace.Header.FiberType
        s(6) = "Serial Number: " & OTDR.Graph.PrimaryTrace.Header.SerialNumber
        s(7) = "Cable Type: " & OTDR.Graph.PrimaryTrace.Header.CableType
        s(8) = "Cable ID: " & OTDR.Graph.PrimaryTrace.Header.CableID
        s(9) = "Location From: " & OTDR.Graph.PrimaryTrace.Header.LocationFrom
        s(10) = "Fiber ID: " & OTDR.Graph.PrimaryTrace.Header.FiberID
        s(11) = "Location To: " & OTDR.Graph.PrimaryTrace.Header.LocationTo

        Dim leftMargin As Integer = e.MarginBounds.Left
        ' Starting 30 above the incoming cursor lifts the report title. The subtitle then lands at
        ' cursor+40 after the 70 step below.
        Dim topMargin As Integer = printVars.cursor.Y - 30

        Dim imageWidth As Integer
        Dim imageHeight As Integer

        ' Despite its name, this is half the margin width, used as the column width of the
        ' two-column rows. The "/" gives a Double, so positions built from it are wrapped in CInt.
        ' Example: a 650-wide margin gives 325, and with an image each column is 325-150=175, so
        ' the pair spans 350 = 650-300.
        Dim fifthRight = (e.MarginBounds.Right - e.MarginBounds.Left) / 2
        ' draw section title
        e.Graphics.DrawString("WELSAVO PriteNor Report", printVars.titleFont, Brushes.Black, leftMargin - 5, topMargin)
        topMargin = topMargin + 70

        e.Graphics.DrawString("General Information", printVars.subtitleFont, Brushes.Black, leftMargin, topMargin)
        topMargin = topMargin + 30

        ' Each word is drawn twice, black offset by one unit and then coloured, giving a drop
        ' shadow. It is placed 50 units above the top margin at the right edge. "Pass" is offset
        ' 100 from the right, "Fail" 70.
        If printVars.trace.Pass Then
            e.Graphics.DrawString("Pass", printVars.titleFont, Brushes.Black, e.MarginBounds.Right - 99, e.MarginBounds.Top - 49)
            e.Graphics.DrawString("Pass", printVars.titleFont, Brushes.Green, e.MarginBounds.Right - 100, e.MarginBounds.Top - 50)
        Else
            e.Graphics.DrawString("Fail", printVars.titleFont, Brushes.Black, e.MarginBounds.Right - 69, e.MarginBounds.Top - 49)
            e.Graphics.DrawString("Fail", printVars.titleFont, Brushes.Red, e.MarginBounds.Right - 70, e.MarginBounds.Top - 50)
        End If

        ' One height serves every row. It is the first field's text measured wrapped at margin
        ' width, plus 7 for padding. It is stored in printVars, so it outlives this call.
        printVars.cellHeight = CInt(e.Graphics.MeasureString(s(0), printVars.printFont, e.MarginBounds.Width).Height + 7)
        ' A separate font copy is made here and disposed at the end of the sub.
        Dim cellFont As New Font(printVars.printFont, FontStyle.Regular)

        ' draw the image if available
        If OTDR.ScopeTab.ScopeImage.Image IsNot Nothing Then
            Dim img = OTDR.ScopeTab.ScopeImage.Image
            imageWidth = img.Width
            imageHeight = img.Height

            Dim stringFormatImation As New StringFormat
            stringFormatImation.Alignment = StringAlignment.Far
            ' draw image title
            e.Graphics.DrawString("Connector Image", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Right, printVars.cursor.Y + 40, stringFormatImation)

            ' Three size cases share one 300x228 frame whose right edge is the right margin. A
            ' 296x220 image is drawn unscaled. A 240x228 image is squeezed to 240x220 and placed
            ' 274 from the right. Any other size is stretched to 296x220. In each case a white
            ' strip 10 wide just past the right margin is filled, and the frame is drawn after it
            ' so the frame's right edge stays visible.
            If imageWidth = 296 And imageHeight = 220 Then
                e.Graphics.DrawImage(img, e.MarginBounds.Right - 300, topMargin)
                e.Graphics.FillRectangle(Brushes.White, New Rectangle(e.MarginBounds.Right, topMargin, 10, 250))
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Right - 300, topMargin, 300, 228))
            ElseIf imageWidth = 240 And imageHeight = 228 Then
                ' The resized copy is turned into a GDI bitmap handle and back into an Image
                ' before drawing. The Image made from the handle is disposed first, then the
                ' handle is freed, but only when no Mono.Runtime type exists. The intermediate
                ' bitmap is disposed last.
                Dim imgray As New Bitmap(240, 220)
                Using g As Graphics = Graphics.FromImage(imgray)
                    g.DrawImage(img, 0, 0, imgray.Width, imgray.Height)
                End Using
                Dim hBmp As IntPtr = imgray.GetHbitmap()
                Dim display As Image = Image.FromHbitmap(hBmp)
                e.Graphics.DrawImage(display, e.MarginBounds.Right - 274, topMargin)
                display.Dispose()
                If Type.GetType("Mono.Runtime") Is Nothing Then DeletePrintHbitmap(hBmp)
                imgray.Dispose()
                e.Graphics.FillRectangle(Brushes.White, New Rectangle(e.MarginBounds.Right, topMargin, 10, 250))
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Right - 300, topMargin, 300, 228))
            Else
                Dim imgray As New Bitmap(296, 220)
                Using g As Graphics = Graphics.FromImage(imgray)
                    g.DrawImage(img, 0, 0, imgray.Width, imgray.Height)
                End Using
                Dim hBmp As IntPtr = imgray.GetHbitmap()
                Dim display As Image = Image.FromHbitmap(hBmp)
                e.Graphics.DrawImage(display, e.MarginBounds.Right - 300, topMargin)
                display.Dispose()
                If Type.GetType("Mono.Runtime") Is Nothing Then DeletePrintHbitmap(hBmp)
                imgray.Dispose()
                e.Graphics.FillRectangle(Brushes.White, New Rectangle(e.MarginBounds.Right, topMargin, 10, 250))
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Right - 300, topMargin, 300, 228))
            End If


            ' draw the first four rows
            For i As Short = 0 To 3
                ' With the image present, each full row stops 300 short of the right margin,
                ' leaving the image column clear.
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, topMargin, e.MarginBounds.Right - e.MarginBounds.Left - 300, printVars.cellHeight))
                e.Graphics.DrawString(s(i), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left, topMargin + 3, e.MarginBounds.Right - e.MarginBounds.Left - 300, printVars.cellHeight))
                topMargin += printVars.cellHeight
            Next

            ' now we are going to print the next eight rows
            ' draw the cell and its contents who have two columns in a row
            For i As Short = 4 To 10 Step +2
                ' i runs 4, 6, 8, 10, giving four rows that pair s(i) with s(i+1) and cover
                ' indices 4 to 11. Each cell is fifthRight-150 wide, and the text is inset 2
                ' horizontally and 3 vertically.
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, topMargin, CInt(fifthRight - 150), printVars.cellHeight))
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(CInt(e.MarginBounds.Left + fifthRight - 150), topMargin, CInt(fifthRight - 150), printVars.cellHeight))
                e.Graphics.DrawString(s(i), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2 - 0, topMargin + 3, fifthRight - 150, printVars.cellHeight))
                leftMargin = CInt(leftMargin + fifthRight - 150)
                e.Graphics.DrawString(s(i + 1), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + fifthRight - 150 + 2, topMargin + 3, fifthRight - 150, printVars.cellHeight))
                leftMargin = e.MarginBounds.Left
                topMargin += printVars.cellHeight
            Next


            ' The notes box is three cell heights less 3 tall. The Notes text wraps inside the
            ' same rectangle and is clipped to it.
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, topMargin, e.MarginBounds.Right - e.MarginBounds.Left - 300, printVars.cellHeight * 3 - 3))
            e.Graphics.DrawString(OTDR.Graph.PrimaryTrace.Header.Notes, cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left, topMargin + 3, e.MarginBounds.Right - e.MarginBounds.Left - 300, printVars.cellHeight * 3 - 3))

            ' Advances by three cells less 5, so the final cursor includes the 30 gap added after
            ' the If.
            topMargin += printVars.cellHeight * 3 - 5
            printVars.cursor.Y = topMargin + 23
        Else
            ' print the first two rows vertical ,eg: company,customer
            For i As Short = 0 To 1
                ' Without an image, only company and customer take full rows. The loop below then
                ' pairs indices 2 to 11 across five two-column rows, each column half the margin
                ' width.
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, topMargin, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight))
                e.Graphics.DrawString(s(i), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, topMargin + 3, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight))
                topMargin += printVars.cellHeight
            Next

            ' now we are going to print the next ten rows
            ' draw the cell and its contents who have two columns in a row
            For i As Short = 2 To 10 Step +2
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, topMargin, CInt(fifthRight), printVars.cellHeight))
                e.Graphics.DrawRectangle(Pens.Black, New Rectangle(CInt(e.MarginBounds.Left + fifthRight), topMargin, CInt(fifthRight), printVars.cellHeight))
                e.Graphics.DrawString(s(i), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2 - 0, topMargin + 3, fifthRight, printVars.cellHeight))
                leftMargin = CInt(leftMargin + fifthRight)
                e.Graphics.DrawString(s(i + 1), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + fifthRight + 2, topMargin + 3, fifthRight, printVars.cellHeight))
                leftMargin = e.MarginBounds.Left
                topMargin += printVars.cellHeight
            Next

            ' This notes box is the full margin width and a full three cells tall, unlike the
            ' narrower image case.
            e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, topMargin, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight * 3))
            e.Graphics.DrawString(OTDR.Graph.PrimaryTrace.Header.Notes, cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left, topMargin + 3, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight * 3))

            topMargin += printVars.cellHeight * 3 - 5

        End If

        ' Leaves a 30-unit gap before the next section. The cursor is written back through the
        ' ByRef structure.
        topMargin += 30
        printVars.cursor.Y = topMargin

        printVars.printed.header = True
        cellFont.Dispose()

    End Sub

    ''' <summary>
    ''' Draws two side-by-side four-row tables, trace settings on the left and pass/fail thresholds
    ''' on the right, then a three-row results table. Rows are a fixed 20 units, not measured from
    ''' the font. In total the cursor moves 30+100+30+80 = 240 units.
    ''' </summary>
    Public Sub OTDR_PrintOverview(ByVal e As PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        Dim leftMiddle As Integer
        Dim fifthLeft As Integer
        Dim fifthMiddle As Integer
        Dim fifthRight As Integer
        Dim rightMiddle As Integer
        Dim Right As Integer
        Dim row2CellLeft As Integer
        Dim row2CellRight As Integer

        Dim stringFormat As New StringFormat
        stringFormat.Alignment = StringAlignment.Far

        ' Column positions come from fifths and halves of the margin width. fifthRight is the left
        ' margin, fifthMiddle adds one fifth, and rightMiddle adds two, so the left table covers
        ' two fifths with a one-fifth label column. The right table runs from the midpoint to the
        ' right margin, split halfway. Example: margins 100 and 750 give leftMiddle 425,
        ' fifthMiddle 230, rightMiddle 360 and row2CellRight 425+Convert.ToInt32(162.5)=587, since
        ' Convert rounds half to even.
        leftMiddle = e.MarginBounds.Left + Convert.ToInt32((e.MarginBounds.Right - e.MarginBounds.Left) / 2)
        fifthLeft = Convert.ToInt32((e.MarginBounds.Right - e.MarginBounds.Left) / 5)
        fifthRight = e.MarginBounds.Left
        fifthMiddle = fifthRight + fifthLeft
        rightMiddle = fifthMiddle + fifthLeft
        Right = e.MarginBounds.Right
        row2CellLeft = leftMiddle
        row2CellRight = row2CellLeft + Convert.ToInt32((Right - row2CellLeft) / 2)

        ' draw section title
        e.Graphics.DrawString("Trace Parameters", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)

        e.Graphics.DrawString("Pass/Fail Parameters", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Right, printVars.cursor.Y, stringFormat)
        printVars.cursor.Y += 30

        ' Each 80-high grid is an outline with horizontal lines every 20 and one vertical divider.
        ' Text below is drawn 3 units below each line.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(fifthRight, printVars.cursor.Y, rightMiddle - fifthRight, 80))
        e.Graphics.DrawLine(Pens.Black, fifthRight, printVars.cursor.Y + 20, rightMiddle, printVars.cursor.Y + 20)
        e.Graphics.DrawLine(Pens.Black, fifthRight, printVars.cursor.Y + 40, rightMiddle, printVars.cursor.Y + 40)
        e.Graphics.DrawLine(Pens.Black, fifthRight, printVars.cursor.Y + 60, rightMiddle, printVars.cursor.Y + 60)
        e.Graphics.DrawLine(Pens.Black, fifthMiddle, printVars.cursor.Y, fifthMiddle, printVars.cursor.Y + 80)
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(row2CellLeft, printVars.cursor.Y, Right - row2CellLeft, 80))
        e.Graphics.DrawLine(Pens.Black, row2CellLeft, printVars.cursor.Y + 20, Right, printVars.cursor.Y + 20)
        e.Graphics.DrawLine(Pens.Black, row2CellLeft, printVars.cursor.Y + 40, Right, printVars.cursor.Y + 40)
        e.Graphics.DrawLine(Pens.Black, row2CellLeft, printVars.cursor.Y + 60, Right, printVars.cursor.Y + 60)
        e.Graphics.DrawLine(Pens.Black, row2CellRight, printVars.cursor.Y, row2CellRight, printVars.cursor.Y + 80)

        ' insert pulse width information
        If Util.isStandardWavelength(printVars.trace.WavelengthInPicometers) Then
            ' The first row's label depends on the same wavelength test used for its value below.
            e.Graphics.DrawString("Wavelength", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 3)
        Else
            e.Graphics.DrawString("Channel", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 3)
        End If
        e.Graphics.DrawString("Pulse Width", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 23)
        e.Graphics.DrawString("Range", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 43)
        e.Graphics.DrawString("Averages", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 63)
        e.Graphics.DrawString("Link Loss Threshold", printVars.printFont, Brushes.Black, row2CellLeft + 5, printVars.cursor.Y + 3)
        e.Graphics.DrawString("System ORL Threshold", printVars.printFont, Brushes.Black, row2CellLeft + 5, printVars.cursor.Y + 23)
        e.Graphics.DrawString("Loss Threshold", printVars.printFont, Brushes.Black, row2CellLeft + 5, printVars.cursor.Y + 43)
        e.Graphics.DrawString("Reflectance Threshold", printVars.printFont, Brushes.Black, row2CellLeft + 5, printVars.cursor.Y + 63)

        ' A standard wavelength prints its plain string. Otherwise the channel name from Util is
        ' shown with the wavelength in parentheses, for example "channel (wavelength)".
        If Util.isStandardWavelength(printVars.trace.WavelengthInPicometers) Then
            e.Graphics.DrawString(printVars.trace.WavelengthString, printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 3)
        Else
            Dim strChannelAndWavelength As String
            strChannelAndWavelength = Util.DWDMWavelengthInPicometersToChannelAsString(printVars.trace.WavelengthInPicometers)
            strChannelAndWavelength = strChannelAndWavelength & " (" & printVars.trace.WavelengthString & ")"
            e.Graphics.DrawString(strChannelAndWavelength, printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 3)
        End If
        e.Graphics.DrawString(printVars.trace.PulseWidthString, printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 23)
        e.Graphics.DrawString(printVars.trace.RangeString, printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 43)
        e.Graphics.DrawString(printVars.trace.CurrentAverage, printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 63)
        ' Thresholds are shown with two decimals. The system ORL row is prefixed ">" and the other
        ' three "<".
        e.Graphics.DrawString("< " & printVars.trace.Thresholds.LinkLoss.Value.ToString("f2") & " dB", printVars.printFont, Brushes.Black, row2CellRight + 5, printVars.cursor.Y + 3)
        e.Graphics.DrawString("> " & printVars.trace.Thresholds.SystemORL.Value.ToString("f2") & " dB", printVars.printFont, Brushes.Black, row2CellRight + 5, printVars.cursor.Y + 23)
        e.Graphics.DrawString("< " & printVars.trace.Thresholds.SpliceLoss.Value.ToString("f2") & " dB", printVars.printFont, Brushes.Black, row2CellRight + 5, printVars.cursor.Y + 43)
        e.Graphics.DrawString("< " & printVars.trace.Thresholds.Reflectance.Value.ToString("f2") & " dB", printVars.printFont, Brushes.Black, row2CellRight + 5, printVars.cursor.Y + 63)

        ' This covers the 80-high table plus a 20-unit gap before the results title.
        printVars.cursor.Y += 100


        ' draw section title
        e.Graphics.DrawString("Results Overview", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)
        printVars.cursor.Y += 30
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(fifthRight, printVars.cursor.Y, rightMiddle - fifthRight, 60))
        e.Graphics.DrawLine(Pens.Black, fifthRight, printVars.cursor.Y + 20, rightMiddle, printVars.cursor.Y + 20)
        e.Graphics.DrawLine(Pens.Black, fifthRight, printVars.cursor.Y + 40, rightMiddle, printVars.cursor.Y + 40)
        e.Graphics.DrawLine(Pens.Black, fifthMiddle, printVars.cursor.Y, fifthMiddle, printVars.cursor.Y + 60)

        e.Graphics.DrawString("Total Length", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 3)
        e.Graphics.DrawString("Link Loss", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 23)
        e.Graphics.DrawString("System ORL", printVars.printFont, Brushes.Black, fifthRight + 5, printVars.cursor.Y + 43)
        ' Length is this trace's link distance minus the primary trace's launch location,
        ' converted from kilometres to the current unit, with three decimals and the unit suffix.
        ' Loss and ORL below are read from the primary trace rather than printVars.trace.
        e.Graphics.DrawString(UoM.Convert_FromKilometers_ToCurrent(printVars.trace.Link.DistanceInKilometers - OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm).ToString("f3") & UoM.Get_Printable_Suffix(UoM.GetCurrent()), printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 3)
        e.Graphics.DrawString(OTDR.Graph.PrimaryTrace.Link.Loss.ToString("f3") & "dB", printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 23)
        e.Graphics.DrawString(OTDR.Graph.PrimaryTrace.Link.ORL.ToString("f2") & "dB", printVars.printFont, Brushes.Black, fifthMiddle + 5, printVars.cursor.Y + 43)

        ' This covers the 60-high results table plus a 20-unit gap.
        printVars.cursor.Y += 80

        printVars.printed.overview = True

    End Sub

    ''' <summary>
    ''' Builds the event schematic laid out for the space below the cursor and measures its lowest
    ''' item. It draws the schematic only if it fits above the bottom margin or the cursor is at or
    ''' above the page top. If it is skipped, the printed flag stays unset so the section remains
    ''' pending.
    ''' </summary>
    Public Sub OTDR_PrintSchematic(ByVal e As PrintPageEventArgs, ByRef printVars As Struct_PrintVars)

        ' The emptiness test uses the form's event list view, not the trace. With no events the
        ' section counts as printed and nothing is drawn.
        If ListView_EventList.Items.Count = 0 Then
            printVars.printed.schematic = True
            Exit Sub
        End If

        ' Items are positioned by CreateFromTrace from the given left and top. The area height
        ' runs from the schematic top down to the bottom margin.
        Dim drawer As New Class_OTDR_Schematic_Tab

        Dim schematic_start_within_page As Integer = 30

        Dim schematic_top_margin As Integer = printVars.cursor.Y + schematic_start_within_page
        drawer.drawAreaWidth = e.MarginBounds.Right - e.MarginBounds.Left
        drawer.drawAreaHeight = e.MarginBounds.Bottom - schematic_top_margin
        drawer.CreateFromTrace(printVars.trace, e.MarginBounds.Left, schematic_top_margin)

        ' Starting at the schematic top means that with no items the bottom stays at the top, so
        ' the fit test only adds the 20 gap.
        Dim schematic_bottom_margin As Integer = schematic_top_margin
        For Each item As Class_OTDR_Schematic_Tab.SchematicItem In drawer.items
            If item.rect.Bottom > schematic_bottom_margin Then
                schematic_bottom_margin = item.rect.Bottom
            End If
        Next

        ' Example: cursor 600, top margin 100, bottom margin 1000 give a schematic top of 630. A
        ' lowest item at 990 makes 1010 > 1000 with 600 > 100, so nothing is drawn. At the page
        ' top it draws even if it overflows.
        If (schematic_bottom_margin + 20 > e.MarginBounds.Bottom) And (printVars.cursor.Y > e.MarginBounds.Top) Then
            Exit Sub
        End If

        ' The title sits at the old cursor, and the items begin 30 below it at the positions
        ' already computed.
        e.Graphics.DrawString("Schematic", printVars.subtitleFont, Brushes.Black, e.MarginBounds.Left, printVars.cursor.Y)
        printVars.cursor.Y = schematic_top_margin
        For Each item As Class_OTDR_Schematic_Tab.SchematicItem In drawer.items
            item.Draw(e.Graphics)
        Next
        ' The cursor ends 20 below the lowest item, matching the margin used in the fit test.
        printVars.cursor.Y = schematic_bottom_margin + 20
        printVars.printed.schematic = True

    End Sub

#End Region

End Class
