' Loads a binary measurement file of per-channel power, frequency and min/max/avg values into the
' shared OSAFileData record, then shows it as a hi-low bar graph, a channel grid, summary labels
' and an expanded statistics grid. OSA_TreeViewAfterSelect first routes the file by signature,
' version and byte length to other loaders, and otherwise parses an 88-channel layout itself
' before redrawing every view in a fixed order. UpdateTable, UpdateLabels,
' PopulateExtendedStatsTable and DoAutoScale treat a channel value at or below the graph's current
' Y-axis minimum as absent, so they must run after that axis range is set. The button, checkbox
' and graph-click handlers rerun these routines or switch which views are visible.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub OSA_TreeViewAfterSelect()
        Dim OSAFilePath As String = "CHANGE ME"

        ' A directory path or a missing file ends the load with no message, before any shared data
        ' is touched.
        If System.IO.Directory.Exists(OSAFilePath) Then
            Exit Sub
        End If
        If Not System.IO.File.Exists(OSAFilePath) Then
            Exit Sub
        End If

        'Store path to the 
        OSAFileData.FilePath = OSAFilePath

        Dim OSAFile As System.IO.FileStream
        Dim OSAStreamReader As System.IO.StreamReader

        Dim PowerTiltVariable As Double
        Dim OSAFileSig() As Byte
        Dim OSAFileLength As Long

        'Initialize Graphing data
        For n = 0 To 99
            ' Slots 0 to 99 are reset to the -99.99 placeholder so channels the file doesn't fill
            ' stay blank; PopulateExtendedStatsTable blanks Min, Max and Avg at this value and
            ' Frequency at any value not above zero.
            OSAFileData.Frequency(n) = -99.99
            OSAFileData.Min(n) = -99.99
            OSAFileData.Avg(n) = -99.99
            OSAFileData.Max(n) = -99.99
            OSAFileData.GraphDataY(n) = -99.99
            OSAFileData.GraphDataX(n) = -99.99
        Next

        Try
            ' On an open failure the system message is shown and the load is abandoned, leaving
            ' only the placeholder data.
            OSAFile = System.IO.File.Open(OSAFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Catch ex As Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        ReDim OSAFileSig(11)
        OSAFile.Read(OSAFileSig, 0, 12)

        If (System.Text.Encoding.ASCII.GetString(OSAFileSig) = "SYDANIA 8100 OSA") Then
            OSAFile.Seek(13, IO.SeekOrigin.Begin)
            ' The version is four bytes from offset 13, combined big-endian: each step shifts the
            ' running value left 8 bits and ORs in the next byte, so bytes 0, 15, 105, 181 give
            ' 1010101, which is above 1010100 and goes to the newer loader.
            Dim FileVersion As Int32 = OSAFile.ReadByte << 8 Or OSAFile.ReadByte
            FileVersion = FileVersion << 8 Or OSAFile.ReadByte
            FileVersion = FileVersion << 8 Or OSAFile.ReadByte

            If FileVersion > 1010100 Then
                'File format ver >= 1.1.1-0
                OSAFile.Close()
                ' The stream is closed before delegating so the other loader can open the file
                ' itself.
                OSA_TreeViewAfterSelect_New()
                Exit Sub
            End If
        End If

        OSAFile.Close()

        Dim OSAFileInfo As System.IO.FileInfo = New System.IO.FileInfo(OSAFilePath)
        OSAFileLength = OSAFileInfo.Length

        ' Files are told apart by exact byte length: 320 or 318 go to LoadCWDMFile, 156 to
        ' Load7800OSAFile, and 1056 to one of two loaders chosen by the signature; each of these
        ' branches resizes the form and returns. Any other length, or a 1056-byte file whose
        ' signature matches neither case, falls through to the parser below.
        If OSAFileLength = 320 Or OSAFileLength = 318 Then
            LoadCWDMFile(OSAFilePath)
            ResizeApplication()
            Exit Sub
        ElseIf OSAFileLength = 156 Then
            Load7800OSAFile(OSAFilePath)
            ResizeApplication()
            Exit Sub
        ElseIf OSAFileLength = 1056 Then
            Dim OSA_Sig(11) As Byte

            Try
                OSAFile = System.IO.File.Open(OSAFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Catch ex As Exception
                MessageBox.Show("The file could not be opened, system message follows:" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End Try

            OSAFile.Read(OSA_Sig, 0, 12)
            OSAFile.Close()

            Select Case System.Text.Encoding.ASCII.GetString(OSA_Sig)
                Case "SYDANIA 8100 OSA"
                    Load8100OSAFile(OSAFilePath)
                    ResizeApplication()
                    Exit Sub
                Case "SYDANIA 8100CWDM"
                    Load8100CWDMFile(OSAFilePath)
                    ResizeApplication()
                    Exit Sub
            End Select
        End If

        ' The layout parsed below uses 16-bit big-endian unsigned words: timestamp at 12–21, total
        ' power at 22–23, 88 powers from 24, 88 frequencies from 200, two flag bytes at 376–377,
        ' tilt at 378–379, min/max/avg triples from 380 to 907, and an optional text header marked
        ' at 1056.
        OSAFileData.NumChannels = 88

        Try
            OSAFile = System.IO.File.Open(OSAFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Catch ex As Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        For OSA_Frequency_Index = 1 To 88
            ' Channel n is plotted at x = n, and GraphDataZ gives the low end of each hi-low bar,
            ' so every bar spans from -99 up to the channel power.
            OSAFileData.GraphDataZ(OSA_Frequency_Index) = -99
            OSAFileData.GraphDataX(OSA_Frequency_Index) = OSA_Frequency_Index
        Next

        OSAFile.Seek(376, IO.SeekOrigin.Begin)
        ' Any nonzero byte sets a flag; the two flags sit in consecutive bytes, so the second
        ' ReadByte needs no seek.
        If OSAFile.ReadByte() Then
            OSAFileData.HighPowerFlag = True
        Else
            OSAFileData.HighPowerFlag = False
        End If
        If OSAFile.ReadByte() Then
            OSAFileData.HighResFlag = True
        Else
            OSAFileData.HighResFlag = False
        End If

        'TimeStamp//
        Dim month As Int32
        Dim day As Int32
        Dim year As Int32
        Dim hour As Int32
        Dim min As Int32
        ' Five words follow in the order month, day, year, hour, minute.
        OSAFile.Seek(12, IO.SeekOrigin.Begin)
        month = OSAFile.ReadByte
        month <<= 8
        month = month Or OSAFile.ReadByte
        day = OSAFile.ReadByte
        day <<= 8
        day = day Or OSAFile.ReadByte
        year = OSAFile.ReadByte
        year <<= 8
        year = year Or OSAFile.ReadByte
        ' The stored year is an offset, so a stored value of N becomes 2000 + N.
        year += 2000
        hour = OSAFile.ReadByte
        hour <<= 8
        hour = hour Or OSAFile.ReadByte
        min = OSAFile.ReadByte
        min <<= 8
        min = min Or OSAFile.ReadByte
        Try
            ' Out-of-range parts such as month 0 or 13 make the Date constructor throw; the
            ' current time is used instead so loading continues.
            OSAFileData.Timestamp = New Date(CInt(year), CInt(month), CInt(day), CInt(hour), CInt(min), 0)
        Catch ex As Exception
            OSAFileData.Timestamp = Now()
        End Try
        '//TimeStamp

        OSAFile.Seek(378, IO.SeekOrigin.Begin)
        ' Tilt is stored in hundredths: a word of 1000 gives 10.00.
        PowerTiltVariable = OSAFile.ReadByte
        PowerTiltVariable <<= 8
        PowerTiltVariable = PowerTiltVariable Or OSAFile.ReadByte
        PowerTiltVariable /= 100

        OSAFile.Seek(22, IO.SeekOrigin.Begin)
        ' Total power is stored as positive hundredths and divided by -100 below: bytes 0x01 0xF4
        ' = 500 give -5.00, and with HighPowerFlag and a tilt of 10.00 it becomes 5.00.
        OSAFileData.TotalPower = OSAFile.ReadByte
        OSAFileData.TotalPower <<= 8
        OSAFileData.TotalPower = OSAFileData.TotalPower Or OSAFile.ReadByte
        OSAFileData.TotalPower /= -100

        'Total Power Tilt
        If OSAFileData.HighPowerFlag Then
            OSAFileData.TotalPower += PowerTiltVariable
        End If
        '//Total Power Tilt

        'Read the output power data of the 88 channels.
        OSAFile.Seek(24, IO.SeekOrigin.Begin)
        For OSA_Power_Index = 1 To 88
            Dim OSAFileVariable As UInt32

            OSAFileVariable = OSAFile.ReadByte
            OSAFileVariable <<= 8
            OSAFileVariable = OSAFileVariable Or OSAFile.ReadByte
            ' Each channel power uses the same negated-hundredths scaling and gets the same tilt
            ' added in high-power files.
            OSAFileData.GraphDataY(OSA_Power_Index) = OSAFileVariable / -100
            'Power Tilt
            If OSAFileData.HighPowerFlag Then
                OSAFileData.GraphDataY(OSA_Power_Index) += PowerTiltVariable
            End If
        Next
        'Read the output frequency data of the 88 channels that follows.
        For OSA_Frequency_Index = 1 To 88
            ' Frequencies follow the 88 power words directly at offset 200, so no seek is needed;
            ' they are hundredths, e.g. 19310 gives 193.10.
            Dim TempBuffer As Int32 = 0
            TempBuffer = OSAFile.ReadByte
            TempBuffer <<= 8
            TempBuffer = TempBuffer Or OSAFile.ReadByte
            OSAFileData.Frequency(OSA_Frequency_Index) = TempBuffer / 100
        Next
        'MIN-AVG-MAX SECTION
        OSAFile.Seek(380, IO.SeekOrigin.Begin)
        ' Each channel has three words in the order min, max, avg, scaled like the powers but with
        ' no tilt added.
        For OSA_MinMaxAvg_Index = 1 To 88
            Dim TempBuffer16 As UInt16

            TempBuffer16 = OSAFile.ReadByte
            TempBuffer16 <<= 8
            TempBuffer16 = TempBuffer16 Or OSAFile.ReadByte
            OSAFileData.Min(OSA_MinMaxAvg_Index) = TempBuffer16 / -100
            TempBuffer16 = OSAFile.ReadByte
            TempBuffer16 <<= 8
            TempBuffer16 = TempBuffer16 Or OSAFile.ReadByte
            OSAFileData.Max(OSA_MinMaxAvg_Index) = TempBuffer16 / -100
            TempBuffer16 = OSAFile.ReadByte
            TempBuffer16 <<= 8
            TempBuffer16 = TempBuffer16 Or OSAFile.ReadByte
            OSAFileData.Avg(OSA_MinMaxAvg_Index) = TempBuffer16 / -100
        Next

        Dim dummya As Integer

        ' Header fields are cleared first so a file without a header does not keep the previous
        ' file's text.
        OSAFileData.HeaderData.ClearAll()

        OSAFile.Seek(1056, IO.SeekOrigin.Begin)
        ' A byte of 170 right after the 1056 data bytes marks an appended text header; on a file
        ' exactly 1056 bytes long ReadByte returns -1, so no header is read.
        dummya = OSAFile.ReadByte()
        If dummya = 170 Then
            'File has a header attached
            OSAFile.Close()

            ' The file is reopened as text and the base stream moved to 1057 before the first
            ' read, so the fourteen lines below are taken in this fixed order and the file must
            ' store them in the same order.
            OSAStreamReader = New System.IO.StreamReader(OSAFilePath)
            OSAStreamReader.BaseStream.Seek(1057, IO.SeekOrigin.Begin)

            OSAFileData.HeaderData.CableID = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.CableType = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.Company = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.Customer = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.Description = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.FiberID = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.FiberType = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.LocationFrom = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.LocationTo = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.Model = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.Notes = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.OperatorName = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.Serial = OSAStreamReader.ReadLine()
            OSAFileData.HeaderData.TestDate = OSAStreamReader.ReadLine()

            OSAStreamReader.Close()
        Else
            OSAFile.Close()
        End If

        Dim Bar As ZedGraph.BarItem

        ' Clearing first makes the bar series item 0 of CurveList, which Graph_Click relies on;
        ' the tilt line is added after it.
        OSA_Graph.GraphPane.CurveList.Clear()

        Bar = OSA_Graph.GraphPane.AddHiLowBar("Bars", OSAFileData.GraphDataX, OSAFileData.GraphDataY, OSAFileData.GraphDataZ, Color.Black)
        Bar.Bar.Fill = New ZedGraph.Fill(Color.LightGray, Color.Black)

        OSA_Graph.GraphPane.XAxis.Scale.Min = 0
        OSA_Graph.GraphPane.XAxis.Scale.Max = 88

        ' High-power files get a -30..20 Y range, others -50..0; this Y minimum decides which
        ' channels the table, labels and stats treat as present.
        If OSAFileData.HighPowerFlag Then
            OSA_Graph.GraphPane.YAxis.Scale.Min = -30
            OSA_Graph.GraphPane.YAxis.Scale.Max = 20
        Else
            OSA_Graph.GraphPane.YAxis.Scale.Min = -50
            OSA_Graph.GraphPane.YAxis.Scale.Max = 0
        End If

        ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
        ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
        SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
        SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

        ' Autoscale may narrow the X span and move the Y maximum, and the tilt line is drawn after
        ' the bars so it stays on top.
        If AutoSizeButton.Checked Then
            DoAutoScale()
        End If
        If PowerTilt.Checked Then
            CalcTiltLine()
        End If

        InitializeOSAGraph()
        ' The table, labels and stats are filled only now, after the axis range is final, because
        ' they compare against its Y minimum.
        UpdateTable()
        PopulateExtendedStatsTable()
        UpdateLabels()
        UpdateOSAMiniTable()
        OSA_Graph.Refresh()

    End Sub

    ''' <summary>
    ''' Fills the channel grid in column pairs: an even column holds channel labels and the odd
    ''' column to its right the powers of the same channels, both formulas assuming ten channels per
    ''' pair.
    ''' </summary>
    Public Sub UpdateTable()
        Dim ChannelNumber As Integer
        Dim tmpDblBuff As Double

        Table.BeginEdit(True)

        For cols = 0 To Table.Columns.Count - 1
            For rows = 0 To Table.Rows.Count - 1
                If cols Mod 2 = 0 Then
                    ' Because cols is even here, cols*5 equals (cols/2)*10: column 2, row 3 labels
                    ' channel 14.
                    ChannelNumber = cols * 5 + rows + 1

                    If ChannelNumber <= OSAFileData.NumChannels Then
                        If OSAFileData.ITUChannels Then
                            Table.Rows(rows).Cells(cols).Value = FormatNumber(OSA_ArbitraryToITUChannelNum(ChannelNumber), 1, False, False, False)
                        Else
                            Table.Rows(rows).Cells(cols).Value = ChannelNumber.ToString
                        End If
                        Table.Rows(rows).Cells(cols).Style.BackColor = Color.FromArgb(230, 230, 255)
                    Else
                        ' Rows past the channel count are skipped, leaving those label cells
                        ' untouched.
                        Continue For
                    End If
                Else
                    Try
                        ' Column 3, row 3 gives Floor(1.5)*10 + 1 + 3 = 14, matching the label
                        ' beside it.
                        ChannelNumber = Math.Floor(cols / 2) * 10 + 1 + rows
                        ' Exit For leaves only the rows loop, so the next column is still filled.
                        If ChannelNumber > OSAFileData.NumChannels Then Exit For
                        tmpDblBuff = OSAFileData.GraphDataY(ChannelNumber)
                        ' Powers at or below the Y minimum, and any cell whose lookup throws, are
                        ' shown blank.
                        If tmpDblBuff > OSA_Graph.GraphPane.YAxis.Scale.Min Then
                            Table.Rows(rows).Cells(cols).Value = FormatNumber(tmpDblBuff, 1, True, False, False)
                            Table.Rows(rows).Cells(cols).Style.ForeColor = Color.Black
                        Else
                            Table.Rows(rows).Cells(cols).Value = ""
                        End If
                    Catch
                        Table.Rows(rows).Cells(cols).Value = ""
                    End Try

                End If
            Next
        Next
        Table.EndEdit()
        Table.Refresh()
    End Sub

    Public Sub UpdateLabels()
        Dim NumChannels, ChannelBegin, ChannelEnd As Integer
        Dim MaxChannel, MinChannel, RunningPowerTotal As Double
        Dim MaxChannelNumber, MinChannelNumber As Integer

        NumChannels = 0
        ChannelBegin = OSAFileData.NumChannels
        ChannelEnd = 0
        MaxChannelNumber = 0
        MaxChannel = -100
        MinChannelNumber = 0
        MinChannel = 100
        RunningPowerTotal = 0

        ' All 96 slots are scanned regardless of NumChannels; only values above the Y minimum are
        ' counted, summed and compared.
        For x = 1 To 96
            If Not (OSAFileData.GraphDataY(x) <= OSA_Graph.GraphPane.YAxis.Scale.Min) Then
                NumChannels += 1
                RunningPowerTotal += OSAFileData.GraphDataY(x)

                ' ChannelBegin starts at NumChannels so the first lower present channel replaces
                ' it, while ChannelEnd ends at the last present channel; Max starts at -100 and
                ' Min at 100 so the first present channel sets both.
                If x < ChannelBegin Then
                    ChannelBegin = x
                End If

                ChannelEnd = x

                If OSAFileData.GraphDataY(x) > MaxChannel Then
                    MaxChannel = OSAFileData.GraphDataY(x)
                    MaxChannelNumber = x
                End If
                If OSAFileData.GraphDataY(x) < MinChannel Then
                    MinChannel = OSAFileData.GraphDataY(x)
                    MinChannelNumber = x
                End If
            End If
        Next

        FileNameText.Text = ""

        ' A timestamp of 1/1/1901 is treated as no date and shown blank.
        If OSAFileData.Timestamp = Date.Parse("1/1/1901") Then
            FileDateText.Text = ""
        Else
            FileDateText.Text = OSAFileData.Timestamp.Date.ToShortDateString
        End If


        NumChannelsText.Text = NumChannels.ToString + " Ch's. (" + ChannelBegin.ToString + "-" + ChannelEnd.ToString + ")"
        ' A total below -50 is reported as unavailable instead of printed.
        If OSAFileData.TotalPower < -50 Then
            TotalPowerText.Text = "Total = N/A or LOW"
        Else
            TotalPowerText.Text = "Total = " + Format(OSAFileData.TotalPower, "0.00")
        End If
        MaxChannelText.Text = "Max = " + MaxChannel.ToString("f2") + " (" + MaxChannelNumber.ToString + ")"
        MinChannelText.Text = "Min = " + MinChannel.ToString("f2") + " (" + MinChannelNumber.ToString + ")"
        RngText.Text = "Rng = " + (MaxChannel - MinChannel).ToString("f2")
        ' Average is the sum over counted channels divided by their count: -3, -5 and -7 give
        ' -5.00.
        AvgText.Text = "Avg = " + (RunningPowerTotal / NumChannels).ToString("f2")
    End Sub

    ''' <summary>
    ''' Builds one row per channel with channel number, wavelength, frequency, min, power, max and
    ''' avg in columns 0, 1, 2, 3, 4, 5 and 6.
    ''' </summary>
    Public Sub PopulateExtendedStatsTable()
        Dim DoubleBuff As Double

        StatsExpanded.Rows.Clear()

        For Index = 1 To OSAFileData.NumChannels
            StatsExpanded.Rows.Add()

            Try
                ' Rows are zero-based while channels start at 1; if the ITU conversion throws,
                ' Continue For leaves the rest of that row empty.
                StatsExpanded.Rows(Index - 1).Cells(0).Value = Index
                If OSAFileData.ITUChannels Then
                    StatsExpanded.Rows(Index - 1).Cells(0).Value = FormatNumber(OSA_ArbitraryToITUChannelNum(Index), 1, False, False, False)
                End If
            Catch ex As Exception
                Continue For
            End Try

            StatsExpanded.Rows(Index - 1).Cells(1).Value = ""
            If OSAFileData.Frequency(Index) > 0 Then
                ' With 18 channels the wavelength is shown as a whole number, otherwise with two
                ' decimals.
                If OSAFileData.NumChannels = 18 Then '//IF OLD INSTRUMENT (1THZ RESOLUTION)
                    ' Dividing 299792.458 by a frequency in THz gives the wavelength in nm: 193.10
                    ' gives 1552.52.
                    StatsExpanded.Rows(Index - 1).Cells(1).Value = (299792.458 / OSAFileData.Frequency(Index)).ToString("f0")
                Else
                    StatsExpanded.Rows(Index - 1).Cells(1).Value = (299792.458 / OSAFileData.Frequency(Index)).ToString("f2")
                End If
            End If

            StatsExpanded.Rows(Index - 1).Cells(2).Value = ""
            If OSAFileData.Frequency(Index) > 0 Then
                StatsExpanded.Rows(Index - 1).Cells(2).Value = OSAFileData.Frequency(Index).ToString("f2")
            End If

            DoubleBuff = OSAFileData.Pow(Index)
            If DoubleBuff < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                StatsExpanded.Rows(Index - 1).Cells(4).Value = ""
            Else
                StatsExpanded.Rows(Index - 1).Cells(4).Value = DoubleBuff.ToString("f2")
                ' Power below PassThresholdLow is red, above PassThresholdHigh yellow, otherwise
                ' green.
                If DoubleBuff < OSAFileData.PassThresholdLow Then
                    StatsExpanded.Rows(Index - 1).Cells(4).Style.ForeColor = Color.Red
                ElseIf DoubleBuff > OSAFileData.PassThresholdHigh Then
                    StatsExpanded.Rows(Index - 1).Cells(4).Style.ForeColor = Color.Yellow
                Else
                    StatsExpanded.Rows(Index - 1).Cells(4).Style.ForeColor = Color.Green
                End If
            End If

            DoubleBuff = OSAFileData.Min(Index)
            ' The ±99.99 placeholders and values below the Y minimum are blanked; Max and Avg
            ' below use the same rule.
            If DoubleBuff = -99.99 Or DoubleBuff = 99.99 Then
                StatsExpanded.Rows(Index - 1).Cells(3).Value = ""
            ElseIf DoubleBuff < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                StatsExpanded.Rows(Index - 1).Cells(3).Value = ""
            Else
                StatsExpanded.Rows(Index - 1).Cells(3).Value = DoubleBuff.ToString("f2")
            End If

            DoubleBuff = OSAFileData.Max(Index)
            If DoubleBuff = -99.99 Or DoubleBuff = 99.99 Then
                StatsExpanded.Rows(Index - 1).Cells(5).Value = ""
            ElseIf DoubleBuff < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                StatsExpanded.Rows(Index - 1).Cells(5).Value = ""
            Else
                StatsExpanded.Rows(Index - 1).Cells(5).Value = DoubleBuff.ToString("f2")
            End If

            DoubleBuff = OSAFileData.Avg(Index)
            If DoubleBuff = -99.99 Or DoubleBuff = 99.99 Then
                StatsExpanded.Rows(Index - 1).Cells(6).Value = ""
            ElseIf DoubleBuff < OSA_Graph.GraphPane.YAxis.Scale.Min Then
                StatsExpanded.Rows(Index - 1).Cells(6).Value = ""
            Else
                StatsExpanded.Rows(Index - 1).Cells(6).Value = DoubleBuff.ToString("f2")
            End If
        Next

        StatsExpanded.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides the graph and refills the stats grid so it reflects the current data and axis before
    ''' being shown.
    ''' </summary>
    Public Sub StatsExpandButton_Click(sender As Object, e As EventArgs) Handles StatsExpandButton.Click
        OSA_Graph.Visible = False
        StatsExpandButton.Visible = False

        PopulateExtendedStatsTable()
        StatsExpanded.Visible = True
        StatsCollapseButton.Visible = True
    End Sub

    ''' <summary>
    ''' Restores the graph and also makes the Table and Stats views visible.
    ''' </summary>
    Public Sub StatsCollapseButton_Click(sender As Object, e As EventArgs) Handles StatsCollapseButton.Click
        StatsExpanded.Visible = False
        StatsCollapseButton.Visible = False
        OSA_Graph.Visible = True
        Table.Visible = True
        Stats.Visible = True
        StatsExpandButton.Visible = True
    End Sub

    Public Sub CalcTiltLine()

        Dim OSATiltDataList As New ZedGraph.PointPairList
        Dim OSALineDataList As New ZedGraph.PointPairList
        Dim Delta_y As Double
        Dim Delta_x As Double

        For Index = 1 To OSAFileData.NumChannels
            ' Tilt uses a fixed -50 cutoff, not the graph's Y minimum.
            If OSAFileData.GraphDataY(Index) > -50 Then
                OSATiltDataList.Add(Index, OSAFileData.GraphDataY(Index))
            End If
        Next Index

        ' A regression needs at least two points, so fewer points draw no line.
        If OSATiltDataList.Count < 2 Then
            Exit Sub
        End If
        OSALineDataList = OSATiltDataList.LinearRegression(OSATiltDataList, OSATiltDataList.Count)
        ' The step between the first two regression points is reused to add one more point beyond
        ' the last.
        Delta_y = OSALineDataList(1).Y - OSALineDataList(0).Y
        Delta_x = OSALineDataList(1).X - OSALineDataList(0).X
        'Extend the line past the data just on this slope
        OSALineDataList.Add(OSALineDataList(OSALineDataList.Count - 1).X + Delta_x, OSALineDataList(OSALineDataList.Count - 1).Y + Delta_y)

        ' The curve is named "Power Tilt" so PowerTilt_Click can find and remove it by label.
        OSA_Graph.GraphPane.AddCurve("Power Tilt", OSALineDataList, Color.Black, ZedGraph.SymbolType.Default)
        OSA_Graph.Refresh()
    End Sub

    Public Sub DoAutoScale()
        Dim BeginX, EndX As Integer
        Dim YState As Double

        BeginX = OSAFileData.NumChannels
        YState = -99

        ' With autoscale off, X is reset to 0..NumChannels+1 and the Y maximum to the power-mode
        ' default; the Y minimum is left as it is.
        If AutoSizeButton.Checked = False Then
            OSA_Graph.GraphPane.XAxis.Scale.Min = 0
            OSA_Graph.GraphPane.XAxis.Scale.Max = OSAFileData.NumChannels + 1
            If OSAFileData.HighPowerFlag Then
                OSA_Graph.GraphPane.YAxis.Scale.Max = 20
            Else
                OSA_Graph.GraphPane.YAxis.Scale.Max = 0
            End If
            OSA_Graph.AxisChange()
            OSA_Graph.Refresh()

            ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
            ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
            SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
            SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

            Return
        End If

        ' BeginX and EndX become the first and last channels above the Y minimum, while YState
        ' tracks the highest power of any channel.
        For Index = 1 To OSAFileData.NumChannels
            If OSAFileData.GraphDataY(Index) > OSA_Graph.GraphPane.YAxis.Scale.Min Then
                If BeginX = OSAFileData.NumChannels Then
                    BeginX = Index
                End If
                EndX = Index
            End If
            If OSAFileData.GraphDataY(Index) > YState Then
                YState = OSAFileData.GraphDataY(Index)
            End If
        Next Index
        OSA_Graph.GraphPane.XAxis.Scale.Min = BeginX - 1
        OSA_Graph.GraphPane.XAxis.Scale.Max = EndX + 1
        ' The Y maximum is the peak plus 1 rounded up to a multiple of 5: a peak of 7.5 gives
        ' Ceiling(1.7)*5 = 10.
        OSA_Graph.GraphPane.YAxis.Scale.Max = Math.Ceiling((YState + 1) / 5) * 5
        OSA_Graph.AxisChange()
        OSA_Graph.Refresh()

        ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
        ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
        SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
        SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString
    End Sub

    Public Sub AutoSizeButton_Click(sender As Object, e As EventArgs) Handles AutoSizeButton.Click
        DoAutoScale()
    End Sub
    ''' <summary>
    ''' Runs on every check-state change: checking adds the tilt line, unchecking removes the curve
    ''' labelled "Power Tilt".
    ''' </summary>
    Public Sub PowerTilt_Click(sender As Object, e As EventArgs) Handles PowerTilt.CheckStateChanged
        If PowerTilt.Checked = True Then
            CalcTiltLine()
        Else
            OSA_Graph.GraphPane.CurveList.Remove(OSA_Graph.GraphPane.CurveList.Item("Power Tilt"))
            OSA_Graph.Refresh()
        End If
    End Sub


    Public Sub Graph_Click(sender As Object, e As MouseEventArgs) Handles OSA_Graph.MouseClick
        Dim Index As Integer = 0
        Dim CurrentMouseLoc As Point = New Point()
        Dim CurrentCurve As ZedGraph.CurveItem = OSA_Graph.GraphPane.CurveList.Item(0)

        ' The screen cursor position is shifted by the form and tab-control origins plus fixed
        ' offsets to get a point for FindNearestPoint.
        CurrentMouseLoc.X = Windows.Forms.Cursor.Position.X - Me.Location.X - Tab_Control.Location.X - 3
        CurrentMouseLoc.Y = Windows.Forms.Cursor.Position.Y - Me.Location.Y - Tab_Control.Location.Y - 50

        ' Index is the position within the bar series, which equals the channel number because the
        ' bars' x data is indexed by channel.
        If OSA_Graph.GraphPane.FindNearestPoint(CurrentMouseLoc, CurrentCurve, Index) Then
            For Each cell As System.Windows.Forms.DataGridViewCell In Table.SelectedCells
                cell.Selected = False
            Next
            ' Selects the power cell laid out by UpdateTable: channel 23 maps to row 2 and column
            ' 2*2+1 = 5.
            Table.Rows((Index - 1) Mod 10).Cells(CInt(Math.Floor((Index - 1) / 10)) * 2 + 1).Selected = True
            Table.Refresh()
        End If
    End Sub


End Class
