' Holds the form's OTDR export and cursor helpers and the OSA view: menu and toolbar setup, graph
' and grid layout, the per-channel readout, and a binary file loader. Load8100OSAFile_Newer fills
' the 1-based OSAFileData arrays for 96 channels. InitializeOSAGraph sizes its grids and X axis
' from OSAFileData.NumChannels as it stands when called. A selection change in Table runs
' UpdateOSAMiniTable, which maps the cell to a channel and copies that channel's values into
' Stats. A power of -99.99 is read as "no data" and shown as N/A; a stored value of -9999
' hundredths decodes to it.
Imports Ionic.Zip
Imports MyToolbox.modToolbox
Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports ZedGraph

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "OTDR Functions"
    ''' <summary>
    ''' Writes every point of the primary trace curve as one "x,y" line, X with four decimals and Y
    ''' with three, so a point at 12.5, -3.25 becomes "12.5000,-3.250".
    ''' </summary>
    Private Sub OTDR_ExportCSV()
        ' export current file / selection to csv
        Dim filelist As New List(Of String)
        Dim li As ListViewItem
        Dim counter As Integer


        ' Stops with a warning before any dialog opens when no primary trace is loaded, since
        ' there would be no curve to write.
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_file_selected___, My.Resources.str_Warning)
            Exit Sub
        End If

        For Each li In ListView_FileList.SelectedItems
            filelist.Add(li.Name)
        Next

        SaveFileDialog1.Filter = "CSV File|*.csv"
        SaveFileDialog1.InitialDirectory = My.Settings.FileDirectory
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try

                Dim myStream As StreamWriter

                ' The False argument makes the writer overwrite an existing file rather than
                ' append to it.
                myStream = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                Using myStream

                For counter = 0 To OTDR.Graph.PrimaryTraceCurve.NPts - 1
                    Dim a, b As Double
                    a = OTDR.Graph.PrimaryTraceCurve(counter).X
                    b = OTDR.Graph.PrimaryTraceCurve(counter).Y
                    myStream.WriteLine(a.ToString("f4") & "," & b.ToString("f3"))
                Next

                myStream.Close()
                End Using

            Catch ex As Exception
                ' Any error while opening or writing is only reported, so the file can be left
                ' partly written.
                MessageBox.Show(ex.Message, My.Resources.str_Warning)
            End Try
        End If

    End Sub

#End Region

#Region "OTDR Utility"

    ''' <summary>
    ''' Moves cursor 0 when it is active and cursor 1 otherwise, then syncs the scroll bar; does
    ''' nothing while no trace is loaded.
    ''' </summary>
    Public Sub MoveToIndex(ByVal IndexOfEvent As Integer)
        If OTDR.Graph.LoadedTraces.Count <> 0 Then
            If OTDR.Graph.Cursors(0).Active Then
                OTDR.Graph.Cursors(0).Index = IndexOfEvent
            Else
                OTDR.Graph.Cursors(1).Index = IndexOfEvent
            End If
            ' The scroll bar takes the graph's active cursor index rather than the argument;
            ' WinForms throws ArgumentOutOfRangeException if that value lies outside the bar's
            ' Minimum..Maximum.
            HScrollBar1.Value = OTDR.Graph.ActiveCursorIndex
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first point whose X is strictly greater than position; with X
    ''' values 0, 0.5 and 1.0, both 0.5 and 0.7 give 2, and 1.2 gives 2 through the early return for
    ''' positions past the last point. When no trace is loaded, or no point passes the test,
    ''' execution reaches End Function and returns 0, the default for Integer.
    ''' </summary>
    Public Function SnapIndex(ByVal position As Single) As Integer
        If OTDR.Graph.LoadedTraces.Count <> 0 Then
            If position > OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points(OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points.Count - 1).X Then
                Return OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points.Count - 1
            Else
                Try
                    Dim PointCount As Integer = 0
                    For PointCount = 0 To OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points.Count - 1
                        If OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points(PointCount).X > position Then Return PointCount
                    Next
                Catch ex As Exception
                    ' HAndle only if needed (no exception is showing up)
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Swaps the two bytes of a 16-bit value: 0x1234 gives temp 0x12, data shifted to 0x3400 (the
    ''' old high byte falls off the UShort), and the result 0x3412.
    ''' </summary>
    Public Function SwitchEndian(ByVal data As UShort) As UShort
        ' Switches the endianness of the incomming unsigned short and returns the switched number
        Dim output As UShort
        Dim temp As Byte
        temp = data >> 8
        data = data << 8
        output = data Or temp
        Return output
    End Function

    ''' <summary>
    ''' Clears the main menu first so repeated calls rebuild it with only File and Help instead of
    ''' adding duplicates, and tints the form and OSA tab light green.
    ''' </summary>
    Public Sub OSA_DrawMenuBar()
        MainMenu.Items.Clear()
        With Menu_File
            .DropDownItems.Clear()
            .DropDownItems.Add(Menu_File_Open)
            ' A new separator is created on each call because the old one was removed by the Clear
            ' above.
            .DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
            .DropDownItems.Add(Menu_File_Print)
            .DropDownItems.Add(Menu_File_PrintPreview)
            .DropDownItems.Add(Menu_File_Exit)
        End With
        MainMenu.Items.Add(Menu_File)

        With Menu_Help
            .DropDownItems.Clear()
            .DropDownItems.Add(Menu_Help_Help)
            .DropDownItems.Add(Menu_Help_About)
        End With
        MainMenu.Items.Add(Menu_Help)
        BackColor = Color.FromArgb(180, 225, 180)
        OSA_Tab_Page.BackColor = Color.FromArgb(180, 225, 180)
    End Sub

    ''' <summary>
    ''' Appends without clearing, so the buttons land at indexes 0 to 3 only if the strip was empty
    ''' beforehand.
    ''' </summary>
    Public Sub OSA_DrawToolBar()
        MainToolStrip.Items.Add(TSB_Open)
        MainToolStrip.Items.Add(TSB_Print)
        MainToolStrip.Items.Add(TSB_PrintPreview)
        MainToolStrip.Items.Add(TSB_Header)
    End Sub

    ''' <summary>
    ''' Dispatches by position in MainToolStrip, matching the order OSA_DrawToolBar adds Open,
    ''' Print, Print Preview and Header.
    ''' </summary>
    Public Sub OSA_ToolBarClickHandler(e As ToolStripItemClickedEventArgs)
        If MainToolStrip.Items(0).Equals(e.ClickedItem) Then
            OTDR_ToolBarClick_Open()
        ElseIf MainToolStrip.Items(1).Equals(e.ClickedItem) Then
            OSA_Print()
        ElseIf MainToolStrip.Items(2).Equals(e.ClickedItem) Then
            OSA_PrintPreview()
        ElseIf MainToolStrip.Items(3).Equals(e.ClickedItem) Then
            frmOSAHeader.Show()
        End If
    End Sub

#End Region

#Region "OSA Functions"

    ''' <summary>
    ''' Scales the stored channel frequency by ten and subtracts 1900; a frequency of 193.10 gives
    ''' 1931 - 1900 = 31.
    ''' </summary>
    Public Function OSA_ArbitraryToITUChannelNum(ByVal channel As Integer) As Double
        Return OSAFileData.Frequency(channel) * 10 - 1900
    End Function

    ''' <summary>
    ''' Builds every OSA display element: the per-channel StatsExpanded grid, default scale and pass
    ''' text fields, the two-column Stats readout, the pass band and header text objects on the
    ''' graph, axis styling, the channel-picker Table and the print preview dialog.
    ''' </summary>
    Public Sub InitializeOSAGraph()
        ' Make sure collapse button is in correct position
        StatsCollapseButton.Location = New Point(990, StatsCollapseButton.Location.Y)
        ' Initialize stats box
        StatsExpanded.Columns.Clear()
        StatsExpanded.Columns.Add("Ch", "Ch")
        StatsExpanded.Columns.Add("Wavelength", "Wavelength")
        StatsExpanded.Columns.Add("Frequency", "Frequency")
        StatsExpanded.Columns.Add("Min Power", "Min Pow")
        StatsExpanded.Columns.Add("Power", "Power")
        StatsExpanded.Columns.Add("Max Power", "Max Pow")
        StatsExpanded.Columns.Add("Avg Power", "Average")
        StatsExpanded.Columns("Ch").DefaultCellStyle.BackColor = Color.FromArgb(224, 223, 227)
        StatsExpanded.Rows.Clear()
        Dim rowcount As Integer
        For rowcount = 0 To OSAFileData.NumChannels - 1
            StatsExpanded.Rows.Add()
            StatsExpanded.Rows(rowcount).Height = 14
            ' Odd rows get a light tint on data columns 1 to 6 only; column 0 keeps the gray set
            ' for the whole Ch column.
            If rowcount Mod 2 <> 0 Then
                StatsExpanded.Rows(rowcount).Cells(1).Style.BackColor = Color.FromArgb(255, 230, 230, 255)
                StatsExpanded.Rows(rowcount).Cells(2).Style.BackColor = Color.FromArgb(255, 230, 230, 255)
                StatsExpanded.Rows(rowcount).Cells(3).Style.BackColor = Color.FromArgb(255, 230, 230, 255)
                StatsExpanded.Rows(rowcount).Cells(4).Style.BackColor = Color.FromArgb(255, 230, 230, 255)
                StatsExpanded.Rows(rowcount).Cells(5).Style.BackColor = Color.FromArgb(255, 230, 230, 255)
                StatsExpanded.Rows(rowcount).Cells(6).Style.BackColor = Color.FromArgb(255, 230, 230, 255)
            End If
        Next

        ' Intialize header data
        OSAFileData.HeaderData = New HeaderClass
        OSAFileData.HeaderData.ClearAll()
        ScaleMinTextBox.Text = "-50"
        ScaleMaxTextBox.Text = "0"
        PassMinTextBox.Text = "-25"
        PassMaxTextBox.Text = "-10"
        SpanBeginTextBox.Text = "0"
        ' Span end is NumChannels + 1, the same value used for the X axis maximum below, so 96
        ' channels give a span of 0 to 97.
        SpanEndTextBox.Text = (OSAFileData.NumChannels + 1).ToString

        ' initialize OSA stats table
        Stats.MultiSelect = False
        Stats.Columns.Add("", "")
        Stats.Columns.Add("", "")
        ' Each column takes half the grid width: label text in column 0, value in column 1, which
        ' UpdateOSAMiniTable fills.
        Stats.Columns(0).Width = Stats.Width / 2
        Stats.Columns(1).Width = Stats.Width / 2

        ' We only need 8 rows for the display
        For k = 0 To 7
            Stats.Rows.Add()
            If k Mod 2 <> 0 Then
                Stats.Rows(k).Height = 17
            Else
                Stats.Rows(k).Height = 18
            End If
        Next

        ' Here are all the lables that we will need
        Stats.Rows(0).Cells(0).Value = "Channel"
        Stats.Rows(1).Cells(0).Value = "Freq."
        Stats.Rows(2).Cells(0).Value = "WL"
        ' Row 3 gets no label and UpdateOSAMiniTable never writes it, so it stays blank between
        ' the wavelength row and the power rows.
        Stats.Rows(4).Cells(0).Value = "Max Pow"
        Stats.Rows(5).Cells(0).Value = "Pow"
        Stats.Rows(6).Cells(0).Value = "Min Pow"
        Stats.Rows(7).Cells(0).Value = "Avg Pow"
        ' Clears cell selection on start
        Stats.Rows(0).Cells(0).Selected = False
        Stats.ClearSelection()

        ' Gray pass zone
        PassArea.Location.X1 = 0
        ' The band's top sits at Y = -10 and its height of 15 reaches down to -25, the same limits
        ' as the default pass text fields; its width of 100 from X = 0 runs past the axis maximum
        ' and is cut off by clipping to the chart.
        PassArea.Location.Width = 100
        PassArea.Location.Y = -10
        PassArea.Location.Height = 15
        ' Drawing behind the grid keeps the shaded band from covering grid lines.
        PassArea.ZOrder = ZedGraph.ZOrder.F_BehindGrid
        PassArea.IsClippedToChartRect = True
        PassArea.Tag = "Pass"
        OSA_Graph.GraphPane.GraphObjList.Add(PassArea)

        ' Create OSA information objects
        FileNameText.Tag = "Filename"
        FileDateText.Tag = "FileDate"
        NumChannelsText.Tag = "NumChannels"
        TotalPowerText.Tag = "TotalPower"
        MaxChannelText.Tag = "MaxChannel"
        MinChannelText.Tag = "MinChannel"
        RngText.Tag = "Range"
        AvgText.Tag = "Average"

        ' Set text coordinate frames
        FileNameText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        ' With PaneFraction, X and Y are fractions of the whole pane, so the text keeps its place
        ' when the form is resized.
        FileDateText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        NumChannelsText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        TotalPowerText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        MaxChannelText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        MinChannelText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        RngText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction
        AvgText.Location.CoordinateFrame = ZedGraph.CoordType.PaneFraction

        ' Place text
        FileNameText.Location.X = 0.05
        FileDateText.Location.X = 0.05
        NumChannelsText.Location.X = 0.22
        TotalPowerText.Location.X = 0.22
        MaxChannelText.Location.X = 0.5
        MinChannelText.Location.X = 0.5
        RngText.Location.X = 0.77
        AvgText.Location.X = 0.77
        ' Two text rows at 0.04 and 0.085 of the pane height, in columns at 0.05, 0.22, 0.5 and
        ' 0.77, fall within the 50-point top margin set below.
        FileNameText.Location.Y = 0.04
        FileDateText.Location.Y = 0.085
        NumChannelsText.Location.Y = 0.04
        TotalPowerText.Location.Y = 0.085
        MaxChannelText.Location.Y = 0.085
        MinChannelText.Location.Y = 0.04
        RngText.Location.Y = 0.085
        AvgText.Location.Y = 0.04

        ' justify textboxes left
        FileNameText.Location.AlignH = ZedGraph.AlignH.Left
        FileDateText.Location.AlignH = ZedGraph.AlignH.Left
        NumChannelsText.Location.AlignH = ZedGraph.AlignH.Left
        TotalPowerText.Location.AlignH = ZedGraph.AlignH.Left
        MaxChannelText.Location.AlignH = ZedGraph.AlignH.Left
        MinChannelText.Location.AlignH = ZedGraph.AlignH.Left
        RngText.Location.AlignH = ZedGraph.AlignH.Left
        AvgText.Location.AlignH = ZedGraph.AlignH.Left

        ' No border around text
        FileNameText.FontSpec.Border.IsVisible = False
        FileDateText.FontSpec.Border.IsVisible = False
        NumChannelsText.FontSpec.Border.IsVisible = False
        TotalPowerText.FontSpec.Border.IsVisible = False
        MaxChannelText.FontSpec.Border.IsVisible = False
        MinChannelText.FontSpec.Border.IsVisible = False
        RngText.FontSpec.Border.IsVisible = False
        AvgText.FontSpec.Border.IsVisible = False

        ' set the text font
        FileNameText.FontSpec.Family = "Ariel"
        FileDateText.FontSpec.Family = "Ariel"
        NumChannelsText.FontSpec.Family = "Ariel"
        TotalPowerText.FontSpec.Family = "Ariel"
        MaxChannelText.FontSpec.Family = "Ariel"
        MinChannelText.FontSpec.Family = "Ariel"
        RngText.FontSpec.Family = "Ariel"
        AvgText.FontSpec.Family = "Ariel"

        ' set text to be empty (We'll be given more when we actually load a file)
        FileNameText.Text = ""
        FileDateText.Text = ""
        NumChannelsText.Text = ""
        TotalPowerText.Text = ""
        MaxChannelText.Text = ""
        MinChannelText.Text = ""
        RngText.Text = ""
        AvgText.Text = ""

        ' Add text to Zedgraph
        OSA_Graph.GraphPane.GraphObjList.Add(FileNameText)
        OSA_Graph.GraphPane.GraphObjList.Add(FileDateText)
        OSA_Graph.GraphPane.GraphObjList.Add(NumChannelsText)
        OSA_Graph.GraphPane.GraphObjList.Add(TotalPowerText)
        OSA_Graph.GraphPane.GraphObjList.Add(MaxChannelText)
        OSA_Graph.GraphPane.GraphObjList.Add(MinChannelText)
        OSA_Graph.GraphPane.GraphObjList.Add(RngText)
        OSA_Graph.GraphPane.GraphObjList.Add(AvgText)

        With OSA_Graph.GraphPane

            ' set X-Axis options
            With .XAxis
                .Type = ZedGraph.AxisType.Linear
                .MajorGrid.IsVisible = False
                .MajorTic.IsOpposite = False
                .MinorTic.IsOpposite = False
                .Title.IsVisible = False
                .Scale.Format = "f0"
                .Scale.Min = 0
                ' Channels sit at X = 1..NumChannels with one empty unit on each side; 96 channels
                ' give an axis of 0 to 97.
                .Scale.Max = OSAFileData.NumChannels + 1
                .Scale.MajorStep = 5
                .Scale.MinorStep = 1
                .Scale.FontSpec.Size = 10
            End With

            ' Set Y Axis options
            With .YAxis
                .MajorGrid.IsVisible = True
                .MajorGrid.DashOn = 0
                .MajorGrid.Color = Color.Gray
                .MajorTic.IsOpposite = False
                .MinorTic.IsOpposite = False
                .Title.IsVisible = False
                .Scale.Align = ZedGraph.AlignP.Inside
                ' The Y range of -50 to 0 matches the default scale text fields;
                ' UpdateOSAMiniTable compares readings against this minimum to show "Low".
                .Scale.Min = -50
                .Scale.Max = 0
                .Scale.MajorStep = 5
                .Scale.MinorStep = 1
                .Scale.FontSpec.Size = 10
            End With

            ' No legend
            .Legend.IsVisible = False
            .Legend.Position = ZedGraph.LegendPos.BottomFlushLeft
            .Legend.IsHStack = False

            ' Adjust margins            
            .Margin.Top = 50
            .Margin.Bottom = 5
            .Margin.Left = 5

            ' No title
            .Title.IsVisible = False

            ' No Y2 axis
            .Y2Axis.IsVisible = False
        End With

        ' Show pointvalues
        OSA_Graph.IsShowPointValues = True

        ' Fills the chart area with a three-color gradient at a 90-degree angle.
        OSA_Graph.GraphPane.Chart.Fill = New ZedGraph.Fill(Color.LightGreen, Color.LightYellow, Color.Pink, 90)

        OSA_Graph.IsShowContextMenu = False


        ' Initialize OSA table
        Dim colcount As Integer = 17
        ' Columns 0..17 make 9 column pairs of 10 rows, 90 channels; above 90 channels, columns
        ' 0..19 make 10 pairs, 100 cells, enough for 96.
        If OSAFileData.NumChannels > 90 Then
            colcount = 19
        End If
        Table.Columns.Clear()
        Table.Rows.Clear()

        For k = 0 To colcount
            Table.Columns.Add(k.ToString, "")
            ' Odd columns are 50 wide and even columns 25, and both columns of a pair map to the
            ' same channel in UpdateOSAMiniTable.
            If k Mod 2 <> 0 Then
                Table.Columns(k).Width = 50
            Else
                Table.Columns(k).Width = 25
            End If
        Next

        ' Ten rows, matching the factor of 10 in the cell-to-channel formula.
        For j = 0 To 9
            Table.Rows.Add()
            Table.Rows(j).Height = 14
        Next

        ' Cell (0, 0) maps to channel 1, making it the selected channel at start.
        Table.CurrentCell = Table.Rows(0).Cells(0)
        If OSAFileData.ITUChannels = True Then
            Table.Font = New Font(Table.Font.FontFamily.Name, 7, FontStyle.Regular)
        End If

        'Initialize the printpreviewdialog object.
        OSA_PrintPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        OSA_PrintPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        OSA_PrintPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        ' The preview is tied to OSA_PrintDocument and stays hidden until shown.
        OSA_PrintPreviewDialog.Document = OSA_PrintDocument
        OSA_PrintPreviewDialog.Enabled = True
        OSA_PrintPreviewDialog.Name = "OSA_PrintPreviewDialog"
        OSA_PrintPreviewDialog.Visible = False

    End Sub

    ' Updates the little table showing point values
    Public Sub UpdateOSAMiniTable()
        ' Acts only when exactly one cell is selected; multi-selection and empty selection leave
        ' Stats unchanged.
        If Table.SelectedCells.Count = 1 Then
            Dim selected As DataGridViewCell = Nothing

            ' The empty loop just leaves selected holding the single selected cell.
            For Each selected In Table.SelectedCells
            Next

            ' Since we don't know until runtime size of table, convert
            ' to our channel number. The odd indexed cells are just
            ' padding used for the formatting of the little table
            Dim channel As Integer
            ' VB's "/" gives a Double that is rounded on assignment to Integer (3 / 2 = 1.5 rounds
            ' to 2), so odd columns subtract 1 first; column 3 row 4 gives (3 - 1) / 2 * 10 + 4 +
            ' 1 = 15, the same as column 2 row 4.
            If selected.ColumnIndex Mod 2 = 0 Then
                channel = selected.ColumnIndex / 2 * 10 + selected.RowIndex + 1
            Else
                channel = (selected.ColumnIndex - 1) / 2 * 10 + selected.RowIndex + 1
            End If

            ' update the OSA statistics table
            If channel >= 0 AndAlso channel <= OSAFileData.NumChannels Then
                ' Only channels within 0..NumChannels get here; in the 20-column table with 96
                ' channels, cells for 97 to 100 leave Stats untouched.
                If OSAFileData.ITUChannels = True Then
                    ' Converts an arbitrary channel number to an ITU channel number
                    Stats.Rows(0).Cells(1).Value = FormatNumber(OSA_ArbitraryToITUChannelNum(channel), 1, TriState.False, TriState.False, TriState.False)
                Else
                    Stats.Rows(0).Cells(1).Value = channel
                End If
                Stats.Rows(1).Cells(1).Value = OSAFileData.Frequency(channel).ToString("f2")
                ' Wavelength is 299792.458 divided by the frequency: 193.10 gives 1552.52.
                Stats.Rows(2).Cells(1).Value = (299792.458 / OSAFileData.Frequency(channel)).ToString("f2")
                ' We don't need to remove the minus sign because the negative is just another value of power
                If OSAFileData.GraphDataY(channel) = -99.99 Then
                    Stats.Rows(5).Cells(1).Value = "N/A"
                ElseIf OSAFileData.GraphDataY(channel) < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                    Stats.Rows(5).Cells(1).Value = "Low" & " (" & OSAFileData.GraphDataY(channel).ToString("F2") & ")"
                Else
                    Stats.Rows(5).Cells(1).Value = OSAFileData.GraphDataY(channel)
                End If
                If OSAFileData.Min(channel) = -99.99 Then
                    Stats.Rows(6).Cells(1).Value = "N/A"
                ElseIf OSAFileData.Min(channel) < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                    Stats.Rows(6).Cells(1).Value = "Low" & " (" & OSAFileData.Min(channel).ToString("f2") & ")"
                Else
                    Stats.Rows(6).Cells(1).Value = OSAFileData.Min(channel).ToString("f2")
                End If

                ' Max, Min and Avg pass the same three-way test: -99.99 shows N/A, a value below
                ' the current Y axis minimum shows "Low (value)", e.g. -55.30 against -50, and
                ' anything else shows two decimals; changing the scale changes which values read
                ' Low.
                If OSAFileData.Max(channel) = -99.99 Then
                    Stats.Rows(4).Cells(1).Value = "N/A"
                ElseIf OSAFileData.Max(channel) < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                    Stats.Rows(4).Cells(1).Value = "Low" & " (" & OSAFileData.Max(channel).ToString("f2") & ")"
                Else
                    Stats.Rows(4).Cells(1).Value = OSAFileData.Max(channel).ToString("f2")
                End If

                If OSAFileData.Avg(channel) = -99.99 Then
                    Stats.Rows(7).Cells(1).Value = "N/A"
                ElseIf OSAFileData.Avg(channel) < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                    Stats.Rows(7).Cells(1).Value = "Low" & " (" & OSAFileData.Avg(channel).ToString("f2") & ")"
                Else
                    Stats.Rows(7).Cells(1).Value = OSAFileData.Avg(channel).ToString("f2")
                End If

            End If
        End If

    End Sub

    Public Sub Table_SelectionChanged(sender As Object, e As System.EventArgs) Handles Table.SelectionChanged
        UpdateOSAMiniTable()
    End Sub

#End Region

    ''' <summary>
    ''' Reads a fixed layout: 49 skipped bytes, five blocks of 96 big-endian signed 16-bit values in
    ''' hundredths (power, frequency, min, max, avg), then a power byte and a resolution byte, 1011
    ''' bytes in all.
    ''' </summary>
    Public Sub Load8100OSAFile_Newer(ByVal FilePath As String)

        Dim StreamFromOSAFile As FileStream
        Dim i As Integer
        Dim temp As Short
        Try
            ' If the file cannot be opened, the method returns after the message without touching
            ' OSAFileData.
            StreamFromOSAFile = File.Open(FilePath, FileMode.Open, FileAccess.Read)
        Catch vException As Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbNewLine & vException.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        ' The channel count is fixed at 96 whatever the file's length.
        OSAFileData.NumChannels = 96

        ' Arrays are filled from index 1; GraphDataZ keeps -99.99 and GraphDataX gets the channel
        ' number, while Min, Max and Avg are overwritten by the blocks below.
        For i = 1 To OSAFileData.NumChannels
            OSAFileData.GraphDataZ(i) = -99.99
            OSAFileData.GraphDataX(i) = i
            OSAFileData.Min(i) = -99.99
            OSAFileData.Max(i) = -99.99
            OSAFileData.Avg(i) = -99.99
        Next

        ' Sets the file timestamp to an invalid date
        OSAFileData.Timestamp = Date.Parse("1/1/1901")

        ' Skips to data beginning
        StreamFromOSAFile.Seek(49, SeekOrigin.Begin)

        ' Calibrated data box

        ' Each data block consists of [96] two-byte signed values, high byte first:
        ' read first byte, shift, read second byte, combine
        For i = 1 To OSAFileData.NumChannels
            ' ReadByte's Integer result is stored in a Short; shifting 0xF8 left by 8 wraps to
            ' 0xF800, and Or-ing 0x30 gives 0xF830 = -2000, i.e. -20.00 after division.
            temp = StreamFromOSAFile.ReadByte
            temp = temp << 8
            ' At end of stream ReadByte returns -1, and Or-ing -1 makes temp -1, so a short file
            ' decodes as -0.01 for every missing value.
            temp = temp Or StreamFromOSAFile.ReadByte
            OSAFileData.GraphDataY(i) = temp / 100
        Next

        ' Frequency data
        For i = 1 To OSAFileData.NumChannels
            temp = StreamFromOSAFile.ReadByte
            temp = temp << 8
            temp = temp Or StreamFromOSAFile.ReadByte
            ' A stored 0x4B6E is 19310, giving a frequency of 193.10; the signed Short caps
            ' frequencies at 327.67.
            OSAFileData.Frequency(i) = temp / 100
        Next

        ' Min data box

        For i = 1 To OSAFileData.NumChannels
            temp = StreamFromOSAFile.ReadByte
            temp = temp << 8
            temp = temp Or StreamFromOSAFile.ReadByte
            OSAFileData.Min(i) = temp / 100
        Next

        ' Max data box

        For i = 1 To OSAFileData.NumChannels
            temp = StreamFromOSAFile.ReadByte
            temp = temp << 8
            temp = temp Or StreamFromOSAFile.ReadByte
            OSAFileData.Max(i) = temp / 100
        Next

        ' Avg data box

        For i = 1 To OSAFileData.NumChannels
            temp = StreamFromOSAFile.ReadByte
            temp = temp << 8
            temp = temp Or StreamFromOSAFile.ReadByte
            OSAFileData.Avg(i) = temp / 100
        Next

        ' Power Level (saved as power low = 0, high = 1)
        If StreamFromOSAFile.ReadByte = 1 Then OSAFileData.HighPowerFlag = True Else OSAFileData.HighPowerFlag = False

        ' Resolution (Low = 0, otherwise High)
        If StreamFromOSAFile.ReadByte <> 0 Then OSAFileData.HighResFlag = True Else OSAFileData.HighResFlag = False

        ' ITUChannels is then set True unconditionally, so later calls to UpdateOSAMiniTable show
        ' converted channel numbers and InitializeOSAGraph uses the 7-point table font.
        StreamFromOSAFile.Close()

        ' assume we're using channel numbers
        OSAFileData.ITUChannels = True

    End Sub

End Class
