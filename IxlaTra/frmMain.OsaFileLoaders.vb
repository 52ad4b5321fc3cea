' Decodes binary spectrum-analyzer result files of four layouts into the shared OSAFileData
' record, then redraws the form's ZedGraph bar chart and tables from it. Each loader opens the
' file read-only and fills all 88 slots of the channel arrays: real readings for its own channel
' count, and -99.99 or zero elsewhere. Values are big-endian signed integers at fixed offsets,
' scaled by 1/100. Each loader closes the stream before it touches the UI. A loader that parses
' the file itself then runs the same display sequence: clear curves, add one HiLowBar item, set
' axis scales, copy them to the scale text boxes, optionally autoscale and draw the tilt line, and
' rebuild the tables, labels and graph. The tree handler loads through Load8100OSAFile_Newer and
' then runs that display sequence itself.
Imports System
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Forms.ListView
Imports File = System.IO.File
Imports MyToolboxLibrary
Imports ZedGraph
Imports System.Drawing.Printing
Imports System.Drawing
Imports Ionic.Zip


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Loading OSA Files"

    ''' <summary>
    ''' Reads the 88-channel 8100 layout. Five tables of 88 two-byte values sit back to back from
    ''' offset 49: levels, frequencies, min, max and avg. A high-power byte follows them, and
    ''' optional span and total-power fields lie at 932 to 947. A file whose version word is above
    ''' the threshold is handed to Load8100OSAFile_Newer without being parsed here.
    ''' </summary>
    Public Sub Load8100OSAFile(ByVal FilePath As String)
        Dim fStream As FileStream

        Dim dataBlockLength As Short

        ' Holds the byte read right after the Avg table. Only the value 1 adds 20 to the levels
        ' and total power and selects the raised Y range further down.
        Dim temp As Byte = 0 'zero dbm=0  20dbm=1
        ' The default span 0 to 89 leaves one empty unit on each side of channels 1 to 88. It is
        ' replaced only when the span flag byte is 1.
        Dim MinSpan As Byte = 0
        Dim MaxSpan As Byte = 89
        Dim SpanFlag As Byte

        ' If the open fails, the user sees the system message and the method returns before
        ' OSAFileData is changed, so the previous file's data stays in place.
        Try
            fStream = File.Open(FilePath, FileMode.Open, FileAccess.Read)
        Catch ex As System.Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        'Check the type of OSA file
        fStream.Seek(13, SeekOrigin.Begin)
        ' Bytes 13 to 16 are combined high byte first into one 32-bit number. For example, bytes
        ' 00 10 00 00 give 1048576, which is above the threshold, so this stream is closed and the
        ' newer parser takes over.
        If ((((((fStream.ReadByte << 8) Or fStream.ReadByte) << 8) Or fStream.ReadByte) << 8) Or fStream.ReadByte) > 1010100 Then
            fStream.Close()
            Load8100OSAFile_Newer(FilePath)
            Exit Sub
        End If

        'Prepopulate the label arrays in case data is missing it will not crash the program
        OSAFileData.NumChannels = 88
        ' GraphDataZ is the lower end of each HiLowBar, so every bar runs from -99.99 up to its
        ' level. GraphDataX places channel n at x = n.
        For Index = 1 To OSAFileData.NumChannels
            OSAFileData.GraphDataZ(Index) = -99.99
            OSAFileData.GraphDataX(Index) = Index
            OSAFileData.Min(Index) = -99.99
            OSAFileData.Max(Index) = -99.99
            OSAFileData.Avg(Index) = -99.99
        Next

        ' This layout yields no timestamp here, so a fixed sentinel value is stored instead of a
        ' date read from the file.
        OSAFileData.Timestamp = DateTime.Parse("1/1/1901")

        'Get the Y Axis only
        fStream.Seek(49, SeekOrigin.Begin)
        ' Each value is two bytes, high byte first, built up in a Short so it comes out signed.
        ' For example, bytes FE 0C give 0xFE0C = -500, stored as -5.00. After 88 values the stream
        ' sits at 225, where the frequency table begins.
        For Index = 1 To OSAFileData.NumChannels
            ' If the file ends early, ReadByte returns -1 for both bytes. These combine to -1, so
            ' the channel reads -0.01.
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.GraphDataY(Index) = dataBlockLength / 100
        Next

        'Get the Frequency Channel Data
        For Count = 1 To OSAFileData.NumChannels
            ' The frequency table occupies 225 to 432 and uses the same signed /100 encoding. For
            ' example, 19350 becomes 193.50.
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.Frequency(Count) = (dataBlockLength / 100)
        Next

        'Get the Min Array Data
        For Count = 1 To OSAFileData.NumChannels
            ' The Min table occupies 401 to 576.
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.Min(Count) = (dataBlockLength / 100)
        Next

        'Get the Max Array Data
        For Count = 1 To OSAFileData.NumChannels
            ' The Max table occupies 577 to 752.
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.Max(Count) = (dataBlockLength / 100)
        Next

        'Get the Avg Array Data
        For Count = 1 To OSAFileData.NumChannels
            ' The Avg table occupies 753 to 928. After it the stream is at 929, the high-power
            ' byte read next.
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.Avg(Count) = (dataBlockLength / 100)
        Next

        'Get the high power zero dBm offset
        temp = fStream.ReadByte
        ' Any byte other than exactly 1 clears the flag.
        If temp = 1 Then
            OSAFileData.HighPowerFlag = True
        Else
            OSAFileData.HighPowerFlag = False
        End If

        ' The span flag is at 943. When it is 1, the bytes at 932 and 933 become the first and
        ' last channel shown, with two added to the end. For example, 10 and 40 give an X span of
        ' 10 to 42.
        fStream.Seek(943, SeekOrigin.Begin) 'mod for VOA file handling 10/16/15
        SpanFlag = fStream.ReadByte
        If SpanFlag = 1 Then
            fStream.Seek(932, SeekOrigin.Begin)
            MinSpan = fStream.ReadByte
            MaxSpan = fStream.ReadByte
            MaxSpan = MaxSpan + 2
        End If
        'Handle total power
        fStream.Seek(945, SeekOrigin.Begin)
        ' Total power is read only when the marker byte at 945 equals 170 (&HAA). The value then
        ' sits at 946 and 947 in the same signed /100 form. Without the marker, -99.99 marks the
        ' value as absent.
        If CByte(fStream.ReadByte) = 170 Then
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.TotalPower = dataBlockLength / 100
        Else
            OSAFileData.TotalPower = -99.99
        End If

        ' All file reads end here; the remaining steps work only from OSAFileData and the
        ' controls.
        fStream.Close()

        'Offset total power, XY Y data, and tilt line if high power
        If (temp = 1) Then
            ' High-power files get 20 added to every level and to total power. For example, a
            ' stored -25.30 shows as -5.30. Min, Max and Avg are left as read.
            For Count = 1 To OSAFileData.NumChannels
                OSAFileData.GraphDataY(Count) = OSAFileData.GraphDataY(Count) + 20
            Next
            OSAFileData.TotalPower += 20
        End If

        'Graph the channel data
        OSA_Graph.GraphPane.CurveList.Clear()
        ' CurveList is cleared first so each load replaces the bar item instead of stacking a
        ' second one on the pane.
        Dim t_graphic As ZedGraph.HiLowBarItem = OSA_Graph.GraphPane.AddHiLowBar("Bars", OSAFileData.GraphDataX, OSAFileData.GraphDataY, OSAFileData.GraphDataZ, Color.Black)
        t_graphic.Bar.Fill = New Fill(Color.LightGray, Color.Black)

        'Handle the min/max span of the file
        OSA_Graph.GraphPane.XAxis.Scale.Min = MinSpan
        ' The X span is set before InitializeOSAGraph runs, while the Y range is set after it.
        OSA_Graph.GraphPane.XAxis.Scale.Max = MaxSpan

        InitializeOSAGraph()

        'Set the scale for power if less than 0 or high power
        If (temp = 1) Then 'less than ofset by 20 if high power
            ' The high-power range -30 to 20 is the normal -50 to 0 moved up by the same 20 added
            ' to the levels.
            OSA_Graph.GraphPane.YAxis.Scale.Min = -30
            OSA_Graph.GraphPane.YAxis.Scale.Max = 10 + 10
        Else
            OSA_Graph.GraphPane.YAxis.Scale.Min = -50
            OSA_Graph.GraphPane.YAxis.Scale.Max = 0
        End If

        'Set the scale text boxes to proper values
        ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
        ' The text boxes are filled from the fixed ranges before DoAutoScale runs.
        ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
        SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
        SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

        'Do Autoscale if that button is checked
        If AutoSizeButton.Checked Then DoAutoScale()

        'Calculate power tilt if that box is checked
        If PowerTilt.Checked Then CalcTiltLine()

        'Fill the table with new file data
        UpdateTable()
        ' These rebuild their views from OSAFileData, so they must come after every field above
        ' has been set. Refresh then repaints the graph.
        PopulateExtendedStatsTable()
        UpdateLabels()
        UpdateOSAMiniTable()

        OSA_Graph.Refresh()

    End Sub

    ''' <summary>
    ''' Reads the 8-channel 7800 layout: a date/time block at 12, a four-byte total power at 22,
    ''' eight four-byte levels at 26, min/max/avg records from 60, and an optional text header after
    ''' 1056. Channels 9 to 88 receive -99.99 and zero frequency.
    ''' </summary>
    Public Sub Load7800OSAFile(ByVal FilePath As String)
        Dim fStream As FileStream
        Dim BSR As StreamReader

        Dim Year As Integer
        Dim Month As Integer
        Dim Day As Integer
        Dim Hour As Integer
        Dim Min As Integer
        Dim dataBlockLength As Integer

        Try
            fStream = File.Open(FilePath, FileMode.Open, FileAccess.Read)
        Catch ex As System.Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        ' NumChannels is 8, yet the X and Z defaults cover all 88 slots because the graph is
        ' handed the full arrays.
        OSAFileData.NumChannels = 8
        For index As Integer = 1 To 88
            OSAFileData.GraphDataZ(index) = -99.99
            OSAFileData.GraphDataX(index) = index
        Next

        fStream.Seek(12, SeekOrigin.Begin)

        ' Five two-byte big-endian fields fill offsets 12 to 21: month, day, year, hour and
        ' minute.
        Month = fStream.ReadByte
        Month <<= 8
        Month = (Month Or fStream.ReadByte)

        Day = fStream.ReadByte
        Day <<= 8
        Day = (Day Or fStream.ReadByte)

        Year = fStream.ReadByte
        Year <<= 8
        Year = (Year Or fStream.ReadByte)
        ' The stored year is added to 2000. For example, bytes 00 0F give 2015.
        Year = 2000 + Year    'Handles the 3 digit year in the file

        Hour = fStream.ReadByte
        Hour <<= 8
        Hour = (Hour Or fStream.ReadByte)

        Min = fStream.ReadByte
        Min <<= 8
        Min = (Min Or fStream.ReadByte)

        Try
            ' An impossible value such as month 0 or day 32 makes the DateTime constructor throw.
            ' The load then carries on with the current time instead of failing.
            OSAFileData.Timestamp = New DateTime(Year, Month, Day, Hour, Min, 0)
        Catch
            OSAFileData.Timestamp = Now
        End Try


        fStream.Seek(22, SeekOrigin.Begin)

        ' Four bytes at 22 to 25 are combined in an Integer, so the top bit carries the sign. For
        ' example, FF FF FC 18 is -1000, stored as -10.00.
        dataBlockLength = fStream.ReadByte
        dataBlockLength <<= 8
        dataBlockLength = (dataBlockLength Or fStream.ReadByte)
        dataBlockLength <<= 8
        dataBlockLength = (dataBlockLength Or fStream.ReadByte)
        dataBlockLength <<= 8
        dataBlockLength = (dataBlockLength Or fStream.ReadByte)
        OSAFileData.TotalPower = dataBlockLength / 100

        'Do Loop Data Into the X & Y Array
        fStream.Seek(26, SeekOrigin.Begin)

        ' Channels 1 to 8 take four bytes each from 26 to 57. The rest are set to -99.99, equal to
        ' their bar base, so their bars have no height.
        For index As Integer = 1 To 88
            If index <= 8 Then
                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.GraphDataY(index) = dataBlockLength / 100
            Else        'If there is no data then fill the missing values with -99.99 to make it disappear on the graph
                OSAFileData.GraphDataY(index) = -99.99
            End If
        Next

        'Populate the Frequency (middle wavelength) array
        OSAFileData.Frequency(1) = 203.000
        OSAFileData.Frequency(2) = 201.000
        OSAFileData.Frequency(3) = 198.000
        OSAFileData.Frequency(4) = 196.000
        OSAFileData.Frequency(5) = 193.000
        OSAFileData.Frequency(6) = 191.000
        OSAFileData.Frequency(7) = 188.000
        OSAFileData.Frequency(8) = 186.000
        ' This layout's frequencies come from a fixed table, not from the file, and slots 9 to 88
        ' are zeroed.
        For index As Integer = 9 To 88
            OSAFileData.Frequency(index) = 0
        Next

        ' The statistics start at 60, so bytes 58 and 59 after the level table are not read.
        fStream.Seek(60, SeekOrigin.Begin)

        'Do Loop to get the Min, Max, and Avgs
        For index As Integer = 1 To 88
            If index <= 8 Then
                ' Each channel is a 12-byte record of Min, Max and Avg in that order. Channel n
                ' therefore starts at 60 + 12·(n−1), and channel 8 ends at 155.
                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.Min(index) = dataBlockLength / 100

                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.Max(index) = dataBlockLength / 100

                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.Avg(index) = dataBlockLength / 100
            Else
                OSAFileData.Min(index) = -99.99
                OSAFileData.Max(index) = -99.99
                OSAFileData.Avg(index) = -99.99
            End If
        Next

        ' The header is cleared first so a file without one does not keep the previous file's
        ' text.
        OSAFileData.HeaderData.ClearAll()

        fStream.Seek(1056, SeekOrigin.Begin)
        ' A marker byte &HAA at 1056 means text lines follow. fStream is closed on both branches,
        ' and the file is reopened as text so the header can be read line by line.
        If fStream.ReadByte = &HAA Then
            fStream.Close()
            BSR = New StreamReader(FilePath)
            ' Seeking the base stream before the reader has buffered anything makes the first
            ' ReadLine start at 1057. Fourteen lines are assigned in this fixed order; if the file
            ' has fewer, ReadLine returns Nothing for the rest.
            BSR.BaseStream.Seek(1057, SeekOrigin.Begin)
            OSAFileData.HeaderData.CableID = BSR.ReadLine
            OSAFileData.HeaderData.CableType = BSR.ReadLine
            OSAFileData.HeaderData.Company = BSR.ReadLine
            OSAFileData.HeaderData.Customer = BSR.ReadLine
            OSAFileData.HeaderData.Description = BSR.ReadLine
            OSAFileData.HeaderData.FiberID = BSR.ReadLine
            OSAFileData.HeaderData.FiberType = BSR.ReadLine
            OSAFileData.HeaderData.LocationFrom = BSR.ReadLine
            OSAFileData.HeaderData.LocationTo = BSR.ReadLine
            OSAFileData.HeaderData.Model = BSR.ReadLine
            OSAFileData.HeaderData.Notes = BSR.ReadLine
            OSAFileData.HeaderData.OperatorName = BSR.ReadLine
            OSAFileData.HeaderData.Serial = BSR.ReadLine
            OSAFileData.HeaderData.TestDate = BSR.ReadLine
            BSR.Close()
        Else
            fStream.Close()
        End If

        ' Here InitializeOSAGraph runs before the scales are set, and this layout gets no
        ' high-power offset.
        InitializeOSAGraph()

        'Graph the channel data
        OSA_Graph.GraphPane.CurveList.Clear()
        Dim t_graphic As ZedGraph.HiLowBarItem = OSA_Graph.GraphPane.AddHiLowBar("Bars", OSAFileData.GraphDataX, OSAFileData.GraphDataY, OSAFileData.GraphDataZ, Color.Black)
        t_graphic.Bar.Fill = New Fill(Color.LightGray, Color.Black)

        OSA_Graph.GraphPane.XAxis.Scale.Min = 0
        ' The X span 0 to 9 frames the eight channels with one unit on each side, and the Y range
        ' -50 to 10 is fixed.
        OSA_Graph.GraphPane.XAxis.Scale.Max = 9
        OSA_Graph.GraphPane.YAxis.Scale.Min = -50
        OSA_Graph.GraphPane.YAxis.Scale.Max = 10

        ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
        ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
        SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
        SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

        'Do Autoscale if that button is checked
        If AutoSizeButton.Checked Then DoAutoScale()

        'Calculate power tilt if that box is checked
        If PowerTilt.Checked Then CalcTiltLine()
        UpdateTable()
        PopulateExtendedStatsTable()
        UpdateLabels()
        UpdateOSAMiniTable()

        OSA_Graph.Refresh()

    End Sub

    ''' <summary>
    ''' Reads the 8-channel CWDM variant of the 8100 layout. Only total power and eight two-byte
    ''' levels come from the file. Frequencies are a fixed table, the timestamp is the load time,
    ''' and statistics and header are cleared.
    ''' </summary>
    Public Sub Load8100CWDMFile(ByVal FilePath As String)
        Dim fStream As FileStream
        Dim dataBlockLength As Short

        Try
            fStream = File.Open(FilePath, FileMode.Open, FileAccess.Read)
        Catch ex As System.Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        OSAFileData.NumChannels = 8 ' re-set this to the correct value
        For index As Integer = 1 To 88
            OSAFileData.GraphDataZ(index) = -99.99
            OSAFileData.GraphDataX(index) = index
        Next

        OSAFileData.Timestamp = Now()

        'Get the total power
        fStream.Seek(240, SeekOrigin.Begin)
        ' The marker 170 at 240 gates the total power at 241 and 242. For example, bytes FC 18
        ' give -1000, stored as -10.00. Without the marker, -99.99 is stored.
        If CByte(fStream.ReadByte) = 170 Then
            fStream.Seek(241, SeekOrigin.Begin)
            dataBlockLength = fStream.ReadByte
            dataBlockLength <<= 8
            dataBlockLength = (dataBlockLength Or fStream.ReadByte)
            OSAFileData.TotalPower = dataBlockLength / 100
        Else
            OSAFileData.TotalPower = -99.99
        End If

        'Get the Y Axis only
        fStream.Seek(49, SeekOrigin.Begin)
        ' Levels for channels 1 to 8 occupy 49 to 64, in the same signed two-byte form as the
        ' 88-channel loader. Channels 9 to 88 get -99.99.
        For Index = 1 To 88
            If Index <= 8 Then
                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.GraphDataY(Index) = dataBlockLength / 100
            Else        'If there is no data then fill the missing values with -99.99 to make it disappear on the graph
                OSAFileData.GraphDataY(Index) = -99.99
            End If
        Next

        'Populate the Frequency (middle wavelength) array
        OSAFileData.Frequency(1) = 203.802
        OSAFileData.Frequency(2) = 201.068
        OSAFileData.Frequency(3) = 198.406
        OSAFileData.Frequency(4) = 195.815
        OSAFileData.Frequency(5) = 193.29
        OSAFileData.Frequency(6) = 190.829
        OSAFileData.Frequency(7) = 188.43
        OSAFileData.Frequency(8) = 186.091
        For index As Integer = 9 To 88
            OSAFileData.Frequency(index) = 0
        Next

        fStream.Seek(102, SeekOrigin.Begin)

        'Use Spreadsheet
        For Index = 1 To 88
            ' No per-channel statistics are taken from this layout, so all 88 Min, Max and Avg
            ' slots hold -99.99.
            OSAFileData.Min(Index) = -99.99
            OSAFileData.Max(Index) = -99.99
            OSAFileData.Avg(Index) = -99.99
        Next

        ' The header is emptied, and nothing from the file replaces it.
        OSAFileData.HeaderData.ClearAll()
        fStream.Close()

        InitializeOSAGraph()

        'Graph the channel data
        OSA_Graph.GraphPane.CurveList.Clear()
        Dim t_graphic As ZedGraph.HiLowBarItem = OSA_Graph.GraphPane.AddHiLowBar("Bars", OSAFileData.GraphDataX, OSAFileData.GraphDataY, OSAFileData.GraphDataZ, Color.Black)
        t_graphic.Bar.Fill = New Fill(Color.LightGray, Color.Black)

        OSA_Graph.GraphPane.XAxis.Scale.Min = 0
        ' The span 0 to 9 gives one unit of margin around the eight channels.
        OSA_Graph.GraphPane.XAxis.Scale.Max = 9
        OSA_Graph.GraphPane.YAxis.Scale.Min = -50
        OSA_Graph.GraphPane.YAxis.Scale.Max = 10

        ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
        ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
        SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
        SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

        'Do Autoscale if that button is checked
        If AutoSizeButton.Checked Then DoAutoScale()

        'Calculate power tilt if that box is checked
        If PowerTilt.Checked Then CalcTiltLine()

        UpdateTable()
        PopulateExtendedStatsTable()
        UpdateLabels()
        UpdateOSAMiniTable()

        OSA_Graph.Refresh()
    End Sub

    ''' <summary>
    ''' Parses like Load7800OSAFile, but for 18 channels. Levels sit at 26 to 97, and statistics
    ''' records run from 102 to 317 at 12 bytes per channel. The date, total-power and header fields
    ''' are the same, and the X span is 0 to 19.
    ''' </summary>
    Public Sub LoadCWDMFile(ByVal FilePath As String)
        Dim fStream As FileStream
        Dim BSR As StreamReader


        Dim Year As Integer
        Dim Month As Integer
        Dim Day As Integer
        Dim Hour As Integer
        Dim Min As Integer
        Dim dataBlockLength As Integer

        Try
            fStream = File.Open(FilePath, FileMode.Open, FileAccess.Read)
        Catch ex As System.Exception
            MessageBox.Show("The file could not be opened, system message follows:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        ' Eighteen readings are taken, and slots 19 to 88 are padded so the full arrays can still
        ' be graphed.
        OSAFileData.NumChannels = 18
        For index As Integer = 1 To 88
            OSAFileData.GraphDataZ(index) = -99.99
            OSAFileData.GraphDataX(index) = index
        Next

        fStream.Seek(12, SeekOrigin.Begin)

        'Grab the the date field 
        Month = fStream.ReadByte
        Month <<= 8
        Month = (Month Or fStream.ReadByte)

        Day = fStream.ReadByte
        Day <<= 8
        Day = (Day Or fStream.ReadByte)

        Year = fStream.ReadByte
        Year <<= 8
        Year = (Year Or fStream.ReadByte)
        ' For example, a stored 15 gives the year 2015.
        Year = 2000 + Year    'Handles the 3 digit year in the file

        Hour = fStream.ReadByte
        Hour <<= 8
        Hour = (Hour Or fStream.ReadByte)

        Min = fStream.ReadByte
        Min <<= 8
        Min = (Min Or fStream.ReadByte)

        Try
            ' Same fallback to the current time when the fields do not form a valid date.
            OSAFileData.Timestamp = New DateTime(Year, Month, Day, Hour, Min, 0)
        Catch
            OSAFileData.Timestamp = Now
        End Try


        fStream.Seek(22, SeekOrigin.Begin)

        dataBlockLength = fStream.ReadByte
        dataBlockLength <<= 8
        dataBlockLength = (dataBlockLength Or fStream.ReadByte)
        dataBlockLength <<= 8
        dataBlockLength = (dataBlockLength Or fStream.ReadByte)
        dataBlockLength <<= 8
        dataBlockLength = (dataBlockLength Or fStream.ReadByte)
        OSAFileData.TotalPower = dataBlockLength / 100

        'Do Loop Data Into the X & Y Array
        fStream.Seek(26, SeekOrigin.Begin)

        ' Eighteen four-byte levels fill 26 to 97. Bytes 98 to 101 lie between this table and the
        ' statistics and are passed over by the seek to 102.
        For index As Integer = 1 To 88
            If index <= 18 Then
                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.GraphDataY(index) = dataBlockLength / 100
            Else        'If there is no data then fill the missing values with -99.99 to make it disappear on the graph
                OSAFileData.GraphDataY(index) = -99.99
            End If
        Next

        'Populate the Frequency (middle wavelength) array
        OSAFileData.Frequency(1) = 236.057
        OSAFileData.Frequency(2) = 232.397
        OSAFileData.Frequency(3) = 228.849
        OSAFileData.Frequency(4) = 225.407
        OSAFileData.Frequency(5) = 222.068
        OSAFileData.Frequency(6) = 218.826
        OSAFileData.Frequency(7) = 215.678
        OSAFileData.Frequency(8) = 212.618
        OSAFileData.Frequency(9) = 209.645
        OSAFileData.Frequency(10) = 206.753
        OSAFileData.Frequency(11) = 203.94
        OSAFileData.Frequency(12) = 201.202
        OSAFileData.Frequency(13) = 198.538
        OSAFileData.Frequency(14) = 195.942
        OSAFileData.Frequency(15) = 193.414
        OSAFileData.Frequency(16) = 190.95
        OSAFileData.Frequency(17) = 188.548
        OSAFileData.Frequency(18) = 186.206
        ' Eighteen fixed frequencies are used, and slots 19 to 88 are zeroed.
        For index As Integer = 19 To 88
            OSAFileData.Frequency(index) = 0
        Next

        'Use Spreadsheet as reference
        fStream.Seek(102, SeekOrigin.Begin)

        'Do Loop to get the Min, Max, and Avgs
        For index As Integer = 1 To 88
            If index <= 18 Then
                ' The Min/Max/Avg record for channel n begins at 102 + 12·(n−1). For example,
                ' channel 18 starts at 306 and ends at 317.
                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.Min(index) = dataBlockLength / 100

                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.Max(index) = dataBlockLength / 100

                dataBlockLength = fStream.ReadByte
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                dataBlockLength <<= 8
                dataBlockLength = (dataBlockLength Or fStream.ReadByte)
                OSAFileData.Avg(index) = dataBlockLength / 100
            Else
                OSAFileData.Min(index) = -99.99
                OSAFileData.Max(index) = -99.99
                OSAFileData.Avg(index) = -99.99
            End If
        Next

        OSAFileData.HeaderData.ClearAll()

        fStream.Seek(1056, SeekOrigin.Begin)
        ' The header block works as in Load7800OSAFile, with the same marker and line order.
        If fStream.ReadByte = &HAA Then
            fStream.Close()
            BSR = New StreamReader(FilePath)
            BSR.BaseStream.Seek(1057, SeekOrigin.Begin)
            OSAFileData.HeaderData.CableID = BSR.ReadLine
            OSAFileData.HeaderData.CableType = BSR.ReadLine
            OSAFileData.HeaderData.Company = BSR.ReadLine
            OSAFileData.HeaderData.Customer = BSR.ReadLine
            OSAFileData.HeaderData.Description = BSR.ReadLine
            OSAFileData.HeaderData.FiberID = BSR.ReadLine
            OSAFileData.HeaderData.FiberType = BSR.ReadLine
            OSAFileData.HeaderData.LocationFrom = BSR.ReadLine
            OSAFileData.HeaderData.LocationTo = BSR.ReadLine
            OSAFileData.HeaderData.Model = BSR.ReadLine
            OSAFileData.HeaderData.Notes = BSR.ReadLine
            OSAFileData.HeaderData.OperatorName = BSR.ReadLine
            OSAFileData.HeaderData.Serial = BSR.ReadLine
            OSAFileData.HeaderData.TestDate = BSR.ReadLine
            BSR.Close()
        Else
            fStream.Close()
        End If

        InitializeOSAGraph()

        'Graph the channel data
        OSA_Graph.GraphPane.CurveList.Clear()
        Dim t_graphic As ZedGraph.HiLowBarItem = OSA_Graph.GraphPane.AddHiLowBar("Bars", OSAFileData.GraphDataX, OSAFileData.GraphDataY, OSAFileData.GraphDataZ, Color.Black)
        t_graphic.Bar.Fill = New Fill(Color.LightGray, Color.Black)

        OSA_Graph.GraphPane.XAxis.Scale.Min = 0
        ' The span 0 to 19 leaves one unit on each side of channels 1 to 18.
        OSA_Graph.GraphPane.XAxis.Scale.Max = 19
        OSA_Graph.GraphPane.YAxis.Scale.Min = -50
        OSA_Graph.GraphPane.YAxis.Scale.Max = 10

        ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
        ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
        SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
        SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

        'Do Autoscale if that button is checked
        If AutoSizeButton.Checked Then DoAutoScale()

        'Calculate power tilt if that box is checked
        If PowerTilt.Checked Then CalcTiltLine()

        UpdateTable()
        PopulateExtendedStatsTable()
        UpdateLabels()
        UpdateOSAMiniTable()

        OSA_Graph.Refresh()

    End Sub
#End Region

#Region "Tree Control"
    ''' <summary>
    ''' Loads the path held in SelectedDirectory through Load8100OSAFile_Newer when it names an
    ''' existing file rather than a folder. It then applies the high-power offset and rebuilds the
    ''' graph, scales, tables and window layout itself.
    ''' </summary>
    Public Sub OSA_TreeViewAfterSelect_New()
        Dim SelectedDirectory As String = ""

        ' A folder path is ignored; only a path to an existing file goes on to the load.
        If Not IO.Directory.Exists(SelectedDirectory) Then
            If IO.File.Exists(SelectedDirectory) Then
                OSAFileData.FilePath = SelectedDirectory

                'Call the OSA file load based off of the file type
                Load8100OSAFile_Newer(SelectedDirectory)

                'Offset total power, XY Y data, and tilt line if high power
                If (OSAFileData.HighPowerFlag) Then

                    ' The +20 offset is applied here, after the loader returns, to the levels and
                    ' total power only. It depends on OSAFileData.HighPowerFlag as it stands after
                    ' the load.
                    For Count = 1 To OSAFileData.NumChannels
                        OSAFileData.GraphDataY(Count) = OSAFileData.GraphDataY(Count) + 20
                    Next
                    OSAFileData.TotalPower += 20

                End If

                OSA_Graph.GraphPane.CurveList.Clear()
                Dim t_graphic As ZedGraph.HiLowBarItem = OSA_Graph.GraphPane.AddHiLowBar("Bars", OSAFileData.GraphDataX, OSAFileData.GraphDataY, OSAFileData.GraphDataZ, Color.Black)
                t_graphic.Bar.Fill = New Fill(Color.LightGray, Color.Black)

                OSA_Graph.GraphPane.XAxis.Scale.Min = 0
                ' The X span follows the loaded channel count. For example, 88 channels give 0 to
                ' 89.
                OSA_Graph.GraphPane.XAxis.Scale.Max = OSAFileData.NumChannels + 1

                InitializeOSAGraph()

                'Set the scale for power if less than 0 or high power
                If (OSAFileData.HighPowerFlag) Then
                    ' The high-power Y range is moved up by the same 20 added to the levels.
                    OSA_Graph.GraphPane.YAxis.Scale.Min = -30
                    OSA_Graph.GraphPane.YAxis.Scale.Max = 10 + 10
                Else
                    OSA_Graph.GraphPane.YAxis.Scale.Min = -50
                    OSA_Graph.GraphPane.YAxis.Scale.Max = 0
                End If

                'Set the scale text boxes to proper values
                ScaleMinTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Min.ToString
                ScaleMaxTextBox.Text = OSA_Graph.GraphPane.YAxis.Scale.Max.ToString
                SpanBeginTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Min.ToString
                SpanEndTextBox.Text = OSA_Graph.GraphPane.XAxis.Scale.Max.ToString

                'Do Autoscale if that button is checked
                If AutoSizeButton.Checked Then DoAutoScale()

                'Calculate power tilt if that box is checked
                If PowerTilt.Checked Then CalcTiltLine()

                'Fill the table with new file data
                UpdateTable()
                PopulateExtendedStatsTable()
                UpdateLabels()
                UpdateOSAMiniTable()

                OSA_Graph.Refresh()

                ' ResizeApplication runs last, once the graph and tables are filled.
                ResizeApplication()
            End If
        End If
    End Sub

#End Region

End Class
