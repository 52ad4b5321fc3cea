' Part of the main form: it reads and checks data from the instrument on SerialPort1, turns a
' saved trace's tagged text into distance and level points, and provides ListView sort comparers.
' The serial routines share the port with ConnectionManagerThread, so SaveOTDRCodeFromRAM suspends
' that thread first and resumes it on every way out, including when an exception is rethrown.
' LoadTraceFile takes tagged sections out of a trace's FileString with MyGetParam. It then calls
' MyGetBSL and MyGetKmPerPoint to turn pulse width, wavelength and range into a backscatter figure
' and a point spacing. Each comparer class keeps a column index and a sort order set when it is
' built.
Imports System
Imports System.IO.Ports
Imports System.Threading
Imports System.ComponentModel
Imports ZedGraph
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a one-measurement OldLTSFile from two characters read from the serial port. The first
    ''' character sets the AutoTest, dBm and Positive flags, and the second sets the wavelength and
    ''' the over-range flag. Valid starts as True and is cleared when either character is outside
    ''' its table.
    ''' </summary>
    Public Function DecodeStupidOldLTSFormatBytes() As OldLTSFile
        Dim ChannelPulseWidthChar As Object
        ChannelPulseWidthChar = ChrW(SerialPort1.ReadChar)
        Dim TempFile As New OldLTSFile
        TempFile.Measurement(0) = New OldLTSFileMeasurement
        TempFile.Measurement(0).Valid = True
        ' The eight codes from '@' to 'G' cover every mix of the three flags. AutoTest is True
        ' only for 'D' to 'G', dBm is False for 'B', 'C', 'F' and 'G', and Positive is False for
        ' 'A', 'C', 'E' and 'G'. For example, 'E' gives AutoTest on, dBm on and Positive off.
        Select Case ChannelPulseWidthChar
            Case "@"
                TempFile.Measurement(0).AutoTest = False
                TempFile.Measurement(0).dBm = True
                TempFile.Measurement(0).Positive = True
            Case "A"
                TempFile.Measurement(0).AutoTest = False
                TempFile.Measurement(0).dBm = True
                TempFile.Measurement(0).Positive = False
            Case "B"
                TempFile.Measurement(0).AutoTest = False
                TempFile.Measurement(0).dBm = False
                TempFile.Measurement(0).Positive = True
            Case "C"
                TempFile.Measurement(0).AutoTest = False
                TempFile.Measurement(0).dBm = False
                TempFile.Measurement(0).Positive = False
            Case "D"
                TempFile.Measurement(0).AutoTest = True
                TempFile.Measurement(0).dBm = True
                TempFile.Measurement(0).Positive = True
            Case "E"
                TempFile.Measurement(0).AutoTest = True
                TempFile.Measurement(0).dBm = True
                TempFile.Measurement(0).Positive = False
            Case "F"
                TempFile.Measurement(0).AutoTest = True
                TempFile.Measurement(0).dBm = False
                TempFile.Measurement(0).Positive = True
            Case "G"
                TempFile.Measurement(0).AutoTest = True
                TempFile.Measurement(0).dBm = False
                TempFile.Measurement(0).Positive = False
            Case Else
                TempFile.Measurement(0).Valid = False
                ' An unknown first character returns at once, so the wavelength character is never
                ' read from the port.
                Return TempFile
        End Select
        Dim WaveLengthChar As Object
        WaveLengthChar = ChrW(SerialPort1.ReadChar)
        ' '@' to 'E' and 'H' to 'M' give the same six wavelengths in the same order, and the
        ' second group also sets OverRange. For example, 'L' gives 1550 with OverRange True. An
        ' unknown character leaves the flags set above but marks the measurement invalid.
        Select Case WaveLengthChar
            Case "@"
                TempFile.Measurement(0).Wavelength = 850
                TempFile.Measurement(0).OverRange = False
            Case "A"
                TempFile.Measurement(0).Wavelength = 1300
                TempFile.Measurement(0).OverRange = False
            Case "B"
                TempFile.Measurement(0).Wavelength = 1310
                TempFile.Measurement(0).OverRange = False
            Case "C"
                TempFile.Measurement(0).Wavelength = 1490
                TempFile.Measurement(0).OverRange = False
            Case "D"
                TempFile.Measurement(0).Wavelength = 1550
                TempFile.Measurement(0).OverRange = False
            Case "E"
                TempFile.Measurement(0).Wavelength = 1625
                TempFile.Measurement(0).OverRange = False
            Case "H"
                TempFile.Measurement(0).Wavelength = 850
                TempFile.Measurement(0).OverRange = True
            Case "I"
                TempFile.Measurement(0).Wavelength = 1300
                TempFile.Measurement(0).OverRange = True
            Case "J"
                TempFile.Measurement(0).Wavelength = 1310
                TempFile.Measurement(0).OverRange = True
            Case "K"
                TempFile.Measurement(0).Wavelength = 1490
                TempFile.Measurement(0).OverRange = True
            Case "L"
                TempFile.Measurement(0).Wavelength = 1550
                TempFile.Measurement(0).OverRange = True
            Case "M"
                TempFile.Measurement(0).Wavelength = 1625
                TempFile.Measurement(0).OverRange = True
            Case Else
                TempFile.Measurement(0).Valid = False
        End Select
        Return TempFile
    End Function

    ''' <summary>
    ''' Downloads a block from the instrument's memory, checks it against a 16-bit additive
    ''' checksum, writes it to c:\code.bin and puts that file on the clipboard as a file drop. The
    ''' connection thread stays suspended for the whole exchange so that it cannot read from the
    ''' same port.
    ''' </summary>
    Public Sub SaveOTDRCodeFromRAM()
        If ConnectionManagerThread IsNot Nothing Then
            ConnectionManagerThread.Suspend()
        End If
        Try

        ' With the port closed, the thread has to be resumed here, because Exit Sub inside the Try
        ' skips the resume at the end of the method.
        If SerialPort1.IsOpen = False Then
            If ConnectionManagerThread IsNot Nothing Then
                ConnectionManagerThread.Resume()
            End If
            Exit Sub
        End If

        ' Handshake: send the single byte &HF3, busy-wait for any reply, and repeat every 250 ms
        ' until the reply byte is 'K'. Any other reply is thrown away along with whatever else is
        ' buffered.
        Do
            Thread.Sleep(250)
            SerialPort1.Write(New Byte() {&HF3}, 0, 1)
            Do While SerialPort1.BytesToRead <= 0
            Loop
            If CByte(SerialPort1.ReadByte) = Asc("K") Then
                Exit Do
            Else
                SerialPort1.ReadExisting()
            End If
        Loop

        ' After the 'K', the pause and discard clear out any stray bytes, so that the next four
        ' bytes read are the length header.
        Thread.Sleep(250)
        SerialPort1.ReadExisting()
        Do While SerialPort1.BytesToRead < 4
            My.Application.DoEvents()
        Loop
        Dim tempCodeLength As New UInt32
        'this[0] is hsb
        'this[3] is LSB

        tempCodeLength = SerialPort1.ReadByte
        tempCodeLength = tempCodeLength << 8
        tempCodeLength = tempCodeLength Or SerialPort1.ReadByte
        tempCodeLength = tempCodeLength << 8
        tempCodeLength = tempCodeLength Or SerialPort1.ReadByte
        tempCodeLength = tempCodeLength << 8
        tempCodeLength = tempCodeLength Or SerialPort1.ReadByte

        ' The length must be even so that the loop below can walk whole 16-bit words, and it must
        ' be at least 4 so that there is one data word plus the trailing checksum word. Because
        ' the loop is Do...Loop Until, it runs at least once.
        If tempCodeLength < 4 OrElse tempCodeLength > Integer.MaxValue OrElse tempCodeLength Mod 2 <> 0 Then
            MessageBox.Show("CRC check failed. Try again.", "Failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If ConnectionManagerThread IsNot Nothing Then
                ConnectionManagerThread.Resume()
            End If
            Exit Sub
        End If

        ' Waits, keeping the UI responsive, until the whole block has arrived, so the single Read
        ' call gets every byte.
        Do While SerialPort1.BytesToRead < tempCodeLength
            My.Application.DoEvents()
        Loop
        Dim buffy(tempCodeLength - 1) As Byte
        SerialPort1.Read(buffy, 0, tempCodeLength)
        Dim tempFileCrc As New UInt16
        ' The last two bytes of the block hold the expected checksum, high byte first.
        tempFileCrc = buffy(tempCodeLength - 2)
        tempFileCrc = tempFileCrc << 8
        tempFileCrc = tempFileCrc Or buffy(tempCodeLength - 1)

        Dim CalculatedCrc As New UInt32
        Dim shorty As New UInt16
        Dim index As New Integer
        index = 0
        ' Adds up the data as big-endian 16-bit words, excluding the final checksum word, and
        ' keeps the total modulo 65536. For example, data 01 02 FF FF gives &H0102 + &HFFFF =
        ' &H10101, which reduces to &H0101.
        Do
            shorty = buffy(index)
            shorty = shorty << 8
            shorty = shorty Or buffy(index + 1)
            CalculatedCrc = CalculatedCrc + shorty
            CalculatedCrc = CalculatedCrc Mod 65536
            index += 2
        Loop Until index = tempCodeLength - 2
        If CalculatedCrc <> tempFileCrc Then
            MessageBox.Show("CRC check failed. Try again.", "Failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            System.IO.File.WriteAllBytes("c:\code.bin", buffy)
            MessageBox.Show("Success. File copied to clipboard.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Dim FileCollection(0) As String
            FileCollection(0) = "c:\code.bin"
            ' A FileDrop data object lets the file be pasted into a folder. The True argument
            ' keeps it on the clipboard after the application exits.
            Clipboard.SetDataObject(New DataObject(DataFormats.FileDrop, FileCollection), True)
        End If
        Catch
            ' The thread is resumed before rethrowing so that a failed transfer does not leave the
            ' connection manager suspended.
            If ConnectionManagerThread IsNot Nothing Then
                ConnectionManagerThread.Resume()
            End If
            Throw
        End Try

        If ConnectionManagerThread IsNot Nothing Then
            ConnectionManagerThread.Resume()
        End If
    End Sub
    ''' <summary>
    ''' Typing d, b, g in that order opens the debug form. Any key that breaks the sequence sets the
    ''' counter back to 0, so "ddbg" does not open it, because the second 'd' resets the count.
    ''' </summary>
    Private Sub frmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = "d" And DebugPasswordCounter = 0 Then
            DebugPasswordCounter = 1
        ElseIf e.KeyChar = "b" And DebugPasswordCounter = 1 Then
            DebugPasswordCounter = 2
        ElseIf e.KeyChar = "g" And DebugPasswordCounter = 2 Then
            frmDebug.Show()
            DebugPasswordCounter = 0
        Else
            DebugPasswordCounter = 0
        End If
    End Sub
    ''' <summary>
    ''' Looks up a backscatter level as a string from a pulse width band and a wavelength. Both the
    ''' band names ("Short" to "Extended") and explicit nanosecond values are accepted. For example,
    ''' "1550" with "100ns" falls in the Medium band and gives "62". An unknown pulse width gives
    ''' "0".
    ''' </summary>
    Public Function MyGetBSL(ByVal Wavelength As String, ByVal PulseWidth As String) As String
        If PulseWidth = "Short" Or PulseWidth = "5ns" Or PulseWidth = "10ns" Or PulseWidth = "30ns" Then
            ' Wavelength is a string, but the Case values are numbers, so each comparison converts
            ' it to a number. Within each band the wavelengths between 1471 and 1611 share the
            ' level of the nearest standard wavelength.
            Select Case Wavelength
                Case 850
                    Return "55"
                Case 1300
                    Return "63"
                Case 1310
                    Return "64"
                Case 1490
                    Return "68"
                Case 1550
                    Return "69"
                Case 1625
                    Return "70"
                Case 1471
                    Return "68"
                Case 1491
                    Return "68"
                Case 1511
                    Return "68"
                Case 1531
                    Return "69"
                Case 1551
                    Return "69"
                Case 1571
                    Return "69"
                Case 1591
                    Return "70"
                Case 1611
                    Return "70"
                Case Else
            End Select
        ElseIf PulseWidth = "Medium" Or PulseWidth = "100ns" Or PulseWidth = "300ns" Then
            Select Case Wavelength
                Case 850
                    Return "48"
                Case 1300
                    Return "56"
                Case 1310
                    Return "57"
                Case 1490
                    Return "61"
                Case 1550
                    Return "62"
                Case 1625
                    Return "63"
                Case 1471
                    Return "61"
                Case 1491
                    Return "61"
                Case 1511
                    Return "61"
                Case 1531
                    Return "62"
                Case 1551
                    Return "62"
                Case 1571
                    Return "62"
                Case 1591
                    Return "63"
                Case 1611
                    Return "63"
                Case Else
            End Select
        ElseIf PulseWidth = "Long" Or PulseWidth = "1000ns" Or PulseWidth = "3000ns" Then
            Select Case Wavelength
                Case 850
                    Return "38"
                Case 1300
                    Return "46"
                Case 1310
                    Return "47"
                Case 1490
                    Return "51"
                Case 1550
                    Return "52"
                Case 1625
                    Return "53"
                Case 1471
                    Return "51"
                Case 1491
                    Return "51"
                Case 1511
                    Return "51"
                Case 1531
                    Return "52"
                Case 1551
                    Return "52"
                Case 1571
                    Return "52"
                Case 1591
                    Return "53"
                Case 1611
                    Return "53"
                Case Else
            End Select
        ElseIf PulseWidth = "Extended" Or PulseWidth = "10000ns" Or PulseWidth = "20000ns" Then
            Select Case Wavelength
                Case 850
                    Return "28"
                Case 1300
                    Return "36"
                Case 1310
                    Return "37"
                Case 1490
                    Return "41"
                Case 1550
                    Return "42"
                Case 1625
                    Return "43"
                Case 1471
                    Return "41"
                Case 1491
                    Return "41"
                Case 1511
                    Return "41"
                Case 1531
                    Return "42"
                Case 1551
                    Return "42"
                Case 1571
                    Return "42"
                Case 1591
                    Return "43"
                Case 1611
                    Return "43"
                Case Else
            End Select
        Else
            Debug.Print("Pulse width not found")
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Gives the distance covered by one sample point, in km. Each step up in pulse width
    ''' multiplies it by 4, and a "Short" range gives a quarter of the spacing of any other range.
    ''' For example, Medium with a non-Short range gives 0.004.
    ''' </summary>
    Public Function MyGetKmPerPoint(ByVal PulseWidth As String, ByVal Range As String) As Single
        Select Case PulseWidth
            Case "Short"
                If Range = "Short" Then
                    Return 0.00025
                Else
                    Return 0.001
                End If
            Case "Medium"
                If Range = "Short" Then
                    Return 0.001
                Else
                    Return 0.004
                End If
            Case "Long"
                If Range = "Short" Then
                    Return 0.004
                Else
                    Return 0.016
                End If
            Case "Extended"
                If Range = "Short" Then
                    Return 0.016
                Else
                    Return 0.064
                End If
        End Select
    End Function

    ''' <summary>
    ''' Returns the text between StartKey and EndKey. It skips two characters after the start key
    ''' and stops two before the end key, which allows for line breaks around the value. For
    ''' example, in "[IOR]" &amp; vbCrLf &amp; "1468" &amp; vbCrLf &amp; "[/IOR]" the result is
    ''' "1468".
    ''' </summary>
    Public Function MyGetParam(ByVal text As String, ByVal StartKey As String, ByVal EndKey As String) As String
        Dim h1 As Integer
        Dim h2 As Integer

        h1 = text.IndexOf(StartKey) + (StartKey.Length + 2) 'End of start key (allowing for carriage return)
        h2 = text.IndexOf(EndKey) - 2 'Allowing for carriage return
        ' An end key that is not found makes IndexOf return -1, so h2 becomes -3, and the result
        ' is empty.
        If (h2 = -3) Then
            Return ""
        ElseIf (h2 - h1 < 0) Then
            Return "" 'No text!
        Else
            Return text.Substring(h1, h2 - h1)
        End If
    End Function
    ''' <summary>
    ''' Fills a TraceFile's settings from the tagged sections of its FileString and builds distance
    ''' and level points from the [TraceData] lines. The numeric sections are converted with CInt or
    ''' CDbl, so a missing or non-numeric value raises an exception. A bad timestamp is the one
    ''' exception handled here: it falls back to the current time.
    ''' </summary>
    Public Sub LoadTraceFile(ByVal LoadTrace As TraceFile)
        Dim s() As String = {""}
        LoadTrace.ASeries = False
        Dim file() As String = MyGetParam(LoadTrace.FileString, "[TraceData]", "[/TraceData]").Split(ControlChars.Cr)
        LoadTrace.ZeroOffset = CInt(MyGetParam(LoadTrace.FileString, "[ZeroOffset]", "[/ZeroOffset]"))
        Try
            LoadTrace.TimeStamp = DateTime.Parse(MyGetParam(LoadTrace.FileString, "[TimeStamp]", "[/TimeStamp]"))
        Catch ex As Exception
            LoadTrace.TimeStamp = Now
        End Try
        ' The file stores IOR times 1000, so, for example, 1468 becomes 1.468.
        LoadTrace.IOR = CDbl(MyGetParam(LoadTrace.FileString, "[IOR]", "[/IOR]")) / 1000
        LoadTrace.Wavelength = MyGetParam(LoadTrace.FileString, "[Wavelength]", "[/Wavelength]")
        LoadTrace.PulseWidth = MyGetParam(LoadTrace.FileString, "[PulseWidth]", "[/PulseWidth]")
        LoadTrace.Range = MyGetParam(LoadTrace.FileString, "[Range]", "[/Range]")
        LoadTrace.CurrentAverage = MyGetParam(LoadTrace.FileString, "[CurrentAverage]", "[/CurrentAverage]")
        LoadTrace.AverageMode = MyGetParam(LoadTrace.FileString, "[Averages]", "[/Averages]")

        ' Progress is CurrentAverage as a percentage of AverageMode. For example, 1024 out of 2048
        ' shows "Short (50%)". An AverageMode of 64 is labelled real time whatever the progress.
        Dim TempPercentage As Double = CDbl(LoadTrace.CurrentAverage) / CDbl(LoadTrace.AverageMode) * 100
        If CDbl(LoadTrace.AverageMode) = 64 Then
            LoadTrace.ScanMode = "Real Time"
        ElseIf CDbl(LoadTrace.AverageMode) = 2048 Then
            '2048 mode, maximum average 2048, so show completed when CurrentAverage = AverageMode
            If CDbl(LoadTrace.CurrentAverage) = 2048 Then
                LoadTrace.ScanMode = "Short (Done)"
            Else
                LoadTrace.ScanMode = "Short (" & FormatNumber(TempPercentage.ToString, 0) & "%)"
            End If
        Else
            '65280 mode, maximum average 65,280, so show completed when CurrentAverage = 65,280
            If CDbl(LoadTrace.CurrentAverage) = 65280 Then
                LoadTrace.ScanMode = "Long (Done)"
            Else
                LoadTrace.ScanMode = "Long (" & FormatNumber(TempPercentage.ToString, 0) & "%)"
            End If
        End If

        LoadTrace.BackScatter = MyGetBSL(LoadTrace.Wavelength, LoadTrace.PulseWidth)
        Select Case LoadTrace.PulseWidth
            Case "Short"
                LoadTrace.dBPerKmSpace = 126
            Case "Medium"
                LoadTrace.dBPerKmSpace = 32
            Case "Long"
                LoadTrace.dBPerKmSpace = 6
            Case "Extended"
                LoadTrace.dBPerKmSpace = 6
        End Select
        Dim kmPerPoint As Single = MyGetKmPerPoint(LoadTrace.PulseWidth, LoadTrace.Range)
        ' The spacing is converted from km to kilofeet or miles so that the X values match the
        ' display units chosen in settings.
        If My.Settings.Units = UoM.Unit.KILOFEET Then
            kmPerPoint = kmPerPoint * 3.28084F
        ElseIf My.Settings.Units = UoM.Unit.MILES Then
            kmPerPoint = kmPerPoint * 0.6213712F
        End If

        Dim ListOfPoints As New PointPairList
        Dim DiffList As New PointPairList

        Dim TempCounterA As Integer = 0
        Dim TempCounterB As Integer = 0

        ' The first ZeroOffset lines are skipped. After that, point n is placed at n × kmPerPoint
        ' × (1.499 / IOR), and its level is the line's value divided by 1000. For example, with
        ' kmPerPoint 0.004 and IOR 1.499, point 10 lies at 0.04 and the line "-25000" gives -25.
        For Each emma In file
            If TempCounterB < LoadTrace.ZeroOffset Then
                TempCounterB += 1
            Else
                Try
                    ListOfPoints.Add(TempCounterA * kmPerPoint * (1.499 / LoadTrace.IOR), CDbl(emma) / 1000)
                Catch ex As Exception
                    ' An unparsable line repeats the previous point, if there is one. TempCounterA
                    ' still advances, so later points keep their correct distance.
                    If ListOfPoints.Count > 0 Then
                        ListOfPoints.Add(ListOfPoints.Item(ListOfPoints.Count - 1).X, ListOfPoints.Item(ListOfPoints.Count - 1).Y)
                    End If
                End Try
                TempCounterA += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorts ListView rows by the text of one subitem column. Items are compared with
    ''' String.Compare, and the stored order decides whether that result is negated.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Private column As Integer
        Private order As SortOrder
        Public Sub New()
            column = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(ByVal _column As Integer, ByVal order As SortOrder)
            column = _column
            Me.order = order
        End Sub

        ''' <summary>
        ''' The arguments are cast to ListViewItem, so this comparer only works on ListView items.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnVal As Object = -1
            Dim ix, iy As ListViewItem
            ix = x
            iy = y
            ' An item with only one subitem sorts before one with more, and two such items compare
            ' as equal.
            If (ix.SubItems.Count = 1) Then
                If (iy.SubItems.Count = 1) Then Return 0
                Return -1
            ElseIf (iy.SubItems.Count = 1) Then
                Return 1
            End If

            returnVal = String.Compare(ix.SubItems(column).Text, iy.SubItems(column).Text)

            If (order = SortOrder.Ascending) Then
                returnVal *= -1
            End If
            Return returnVal
        End Function
    End Class
    ''' <summary>
    ''' Sorts ListView rows by a date held in one column as "month/day/year" text. The year is
    ''' compared first, then the month, then the day, and the sign is flipped by the stored order.
    ''' </summary>
    Public Class ListViewItemComparer_Date
        Implements IComparer
        Private column As Integer
        Private order As SortOrder
        Public Sub New()
            column = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(ByVal _column As Integer, ByVal _order As SortOrder)
            column = _column
            order = _order
        End Sub

        ''' <summary>
        ''' Items with a single subitem are handled exactly as in ListViewItemComparer, before any
        ''' date parsing.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnVal As Integer = -1
            Dim ix, iy As ListViewItem
            ix = x
            iy = y

            If (ix.SubItems.Count = 1) Then
                If (iy.SubItems.Count = 1) Then Return 0
                Return -1
            ElseIf (iy.SubItems.Count = 1) Then
                Return 1
            End If

            'Compare date
            Dim SplitStringFirst() As String = ix.SubItems(column).Text.Split("/")
            Dim SplitStringSecond() As String = iy.SubItems(column).Text.Split("/")

            Dim day1 As Integer
            Dim day2 As Integer
            Dim month1 As Integer
            Dim month2 As Integer
            Dim year1 As Integer
            Dim year2 As Integer
            ' A part that will not parse is left at 0. If the text has fewer than three
            ' slash-separated parts, the array access throws, and the Catch treats the two items
            ' as equal.
            Try
                Integer.TryParse(SplitStringFirst(0), month1)
                Integer.TryParse(SplitStringSecond(0), month2)
                Integer.TryParse(SplitStringFirst(1), day1)
                Integer.TryParse(SplitStringSecond(1), day2)
                Integer.TryParse(SplitStringFirst(2), year1)
                Integer.TryParse(SplitStringSecond(2), year2)
            Catch ex As Exception
                Return 0
            End Try
            If (year1 > year2) Then
                returnVal = 1
            ElseIf (year1 < year2) Then
                returnVal = -1
            ElseIf (month1 > month2) Then
                returnVal = 1
            ElseIf (month1 < month2) Then
                returnVal = -1
            ElseIf (day1 > day2) Then
                returnVal = 1
            ElseIf (day1 < day2) Then
                returnVal = -1
            Else
                returnVal = 0
            End If
            If (order = SortOrder.Ascending) Then
                returnVal *= -1
            End If
            Return returnVal
        End Function
    End Class
    Partial Public Class ListViewItemComparer_Numeric
        Implements IComparer
        ''' <summary>
        ''' As in the other comparers, the column and order are fixed when the comparer is built,
        ''' and the default constructor gives column 0 and ascending order.
        ''' </summary>
        Private column As Integer
        Private order As SortOrder

        Public Sub New()
            column = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(ByVal _column As Integer, ByVal _order As SortOrder)
            column = _column
            order = _order
        End Sub
    End Class

End Class
