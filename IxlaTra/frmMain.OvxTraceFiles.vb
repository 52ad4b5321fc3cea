' Converts raw trace buffers from two instrument formats into a text file of bracketed tag
' sections, and converts a baud-rate register value to a rate. The OVXA routine reads a big-endian
' point count and the samples from the front of the buffer. It reads settings from a 1056-byte
' header block that ends the buffer. The OVX routine assumes a fixed layout: 4064 big-endian
' samples, then header fields from byte 8128. It loads them into an NXGNTrace8k, zeroes tail
' samples for some pulse-width and range codes, then writes the sections. Neither routine checks
' buffer length, so a short buffer raises an index exception partway through writing.
Imports System.IO
Imports ZedGraph
Imports System.Drawing.Drawing2D
Imports System.Text
Imports Ionic.Zip

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' When the target already exists, the path is swapped for whatever GetUniqueFilePath returns,
    ''' so the StreamWriter below opens a different file. FileSize is used instead of
    ''' FileData.Length to locate the header, so it must be the real byte count.
    ''' </summary>
    Public Sub SaveOTDRFileFromOVXAInstrumentFile(NewFilePath As String, FileData() As Byte, FileSize As Integer)
        If My.Computer.FileSystem.FileExists(NewFilePath) Then
            NewFilePath = GetUniqueFilePath(NewFilePath)
        End If

        'The instrument header occupies the last 1056 bytes of the file
        Dim Offset As Object = FileSize - 1056
        ' The append flag is False, so an existing file at the final path is overwritten.
        Using SaveFile As New StreamWriter(NewFilePath, False)

        Dim DataByte(15) As Char

        'Number of data points
        Dim NumberOfPoints As Integer = FileData(4) : NumberOfPoints = NumberOfPoints << 8
        NumberOfPoints = NumberOfPoints Or FileData(5) : NumberOfPoints = NumberOfPoints << 8
        NumberOfPoints = NumberOfPoints Or FileData(6) : NumberOfPoints = NumberOfPoints << 8
        NumberOfPoints = NumberOfPoints Or FileData(7)

        SaveFile.WriteLine("[OVXA Trace File]")

        ' The name is up to 16 bytes at the start of the header, each byte mapped straight to a
        ' character. The array is cut at the first zero byte so no null characters reach the
        ' string; with no zero byte, all 16 are kept.
        For I As Integer = 0 To 15
            If FileData(I + Offset) = 0 Then
                Array.Resize(DataByte, I)
                Exit For
            End If
            DataByte(I) = ChrW(FileData(I + Offset))
        Next
        Dim Name As String = New String(DataByte)
        Name = Name.Trim()


        SaveFile.WriteLine("[Name]")
        SaveFile.WriteLine(Name)
        SaveFile.WriteLine("[/Name]")

        ' The field bytes follow the name field, each value big-endian; for example 05 1E gives
        ' 1310.
        Dim Wavelength As Integer = FileData(Offset + 17) : Wavelength = Wavelength << 8
        Wavelength = Wavelength Or FileData(Offset + 18)
        SaveFile.WriteLine("[Wavelength]")
        SaveFile.WriteLine(Wavelength)
        SaveFile.WriteLine("[/Wavelength]")

        Dim IOR As Integer = FileData(Offset + 19) : IOR = IOR << 8
        IOR = IOR Or FileData(Offset + 20)
        SaveFile.WriteLine("[IOR]")
        SaveFile.WriteLine(IOR)
        SaveFile.WriteLine("[/IOR]")

        ' Only codes 0 to 8 are mapped; any other byte leaves the string empty, so a blank line is
        ' written inside the tags.
        Dim PulseWidthByte As Byte = FileData(Offset + 21)
        Dim Result_PulseWidth As String = ""
        If PulseWidthByte = &H0 Then Result_PulseWidth = "5ns"
        If PulseWidthByte = &H1 Then Result_PulseWidth = "10ns"
        If PulseWidthByte = &H2 Then Result_PulseWidth = "30ns"
        If PulseWidthByte = &H3 Then Result_PulseWidth = "100ns"
        If PulseWidthByte = &H4 Then Result_PulseWidth = "300ns"
        If PulseWidthByte = &H5 Then Result_PulseWidth = "1000ns"
        If PulseWidthByte = &H6 Then Result_PulseWidth = "3000ns"
        If PulseWidthByte = &H7 Then Result_PulseWidth = "10000ns"
        If PulseWidthByte = &H8 Then Result_PulseWidth = "20000ns"
        SaveFile.WriteLine("[PulseWidth]")
        SaveFile.WriteLine(Result_PulseWidth)
        SaveFile.WriteLine("[/PulseWidth]")


        ' Codes 0 to 6 map to the texts below, and code 5 is 128km while code 4 is 256km, so the
        ' codes do not rise with distance. Unknown codes write an empty line.
        Dim RangeByte As Byte = FileData(Offset + 22)
        Dim Result_Range As String = ""
        If RangeByte = &H0 Then Result_Range = "1km" : '1000m
        If RangeByte = &H1 Then Result_Range = "4km" : '4000m
        If RangeByte = &H2 Then Result_Range = "16km" : '16000m
        If RangeByte = &H3 Then Result_Range = "64km" : '64000m
        If RangeByte = &H4 Then Result_Range = "256km" : '256000m
        If RangeByte = &H5 Then Result_Range = "128km" : '128000m
        If RangeByte = &H6 Then Result_Range = "250m" : '250m
        SaveFile.WriteLine("[Range]")
        SaveFile.WriteLine(Result_Range)
        SaveFile.WriteLine("[/Range]")


        Dim ResolutionByte As Byte = FileData(Offset + 23)
        Dim Result_Resolution As String = ""
        If ResolutionByte = &H0 Then Result_Resolution = "Low"
        If ResolutionByte = &H1 Then Result_Resolution = "High"
        SaveFile.WriteLine("[Resolution]")
        SaveFile.WriteLine(Result_Resolution)
        SaveFile.WriteLine("[/Resolution]")


        Dim Averages As Integer = FileData(Offset + 24) : Averages = Averages << 8
        Averages = Averages Or FileData(Offset + 25)
        SaveFile.WriteLine("[Averages]")
        SaveFile.WriteLine(Averages)
        SaveFile.WriteLine("[/Averages]")


        Dim CurrentAverage As Integer = FileData(Offset + 26) : CurrentAverage = CurrentAverage << 8
        CurrentAverage = CurrentAverage Or FileData(Offset + 27)
        SaveFile.WriteLine("[CurrentAverage]")
        SaveFile.WriteLine(CurrentAverage)
        SaveFile.WriteLine("[/CurrentAverage]")

        ' Bytes 28 and 29 of the header are skipped; the zero offset comes from bytes 30 and 31.
        Dim ZeroOffset As Integer = FileData(Offset + 30) : ZeroOffset = ZeroOffset << 8
        ZeroOffset = ZeroOffset Or FileData(Offset + 31)
        SaveFile.WriteLine("[ZeroOffset]")
        SaveFile.WriteLine(ZeroOffset)
        SaveFile.WriteLine("[/ZeroOffset]")

        Dim Hour, Minute, Month, Day, Year As Integer
        ' Each time field is one byte, so the year holds at most 255 and reaches the parse below
        ' as typed.
        Hour = FileData(Offset + 32)
        Minute = FileData(Offset + 33)
        Month = FileData(Offset + 34)
        Day = FileData(Offset + 35)
        Year = FileData(Offset + 36)
        Dim TimeStamp As Date
        Try
            ' The string is parsed in month/day/year order with the invariant culture and the year is a single
            ' byte; any parse failure falls back to the current time so the file is still written.
            TimeStamp = Date.Parse(Month.ToString & "/" & Day.ToString & "/" & Year.ToString & " " & Hour.ToString & ":" & Minute.ToString, System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            TimeStamp = Now
        End Try
        SaveFile.WriteLine("[TimeStamp]")
        ' Writing a Date goes through its ToString, so the text follows the current culture rather
        ' than the invariant format used to parse it.
        SaveFile.WriteLine(TimeStamp)
        SaveFile.WriteLine("[/TimeStamp]")


        'Decoded Sample Data
        Dim Data As Integer
        SaveFile.WriteLine("[TraceData]")
        For I As Integer = 0 To NumberOfPoints - 1
            Data = FileData(I * 2 + 8) : Data = Data << 8
            Data = Data Or FileData(I * 2 + 9)
            SaveFile.WriteLine(Data)
        Next
        SaveFile.WriteLine("[/TraceData]")

        'Header notes
        Dim DataByteArray(99) As Char
        ' Notes are read from up to 100 bytes starting 100 bytes into the header. A 255 byte ends
        ' them early, and the array is resized so that byte and anything after it are left out.
        For I As Integer = 0 To 99
            If FileData(Offset + 100 + I) = 255 Then
                Array.Resize(DataByteArray, I)
                Exit For
            End If
            DataByteArray(I) = ChrW(FileData(Offset + 100 + I))
        Next
        Dim HeaderNotes As New String(DataByteArray)
        HeaderNotes = HeaderNotes.Trim()

        SaveFile.WriteLine("[Header_Notes]")
        SaveFile.WriteLine(HeaderNotes)
        SaveFile.WriteLine("[/Header_Notes]")
        SaveFile.WriteLine("[/OVXA Trace File]")

        SaveFile.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The path is not checked for an existing file, so an existing file is overwritten. FileData
    ''' must hold at least 8161 bytes, since the last field read is byte 8160.
    ''' </summary>
    Public Sub SaveOTDRFileFromOVXInstrumentFile(NewFilePath As String, FileData() As Byte)
        'This structure stores all the OTDR data from the instrument in an easy to use format
        Dim OVXTrace As New NXGNTrace8k
        Using SaveFile As New StreamWriter(NewFilePath, False)

        Dim TwoByteValue As UInt16
        For I As UInt16 = 0 To 4063
            TwoByteValue = FileData(I * 2) : TwoByteValue = TwoByteValue << 8
            TwoByteValue = TwoByteValue Or FileData((I * 2) + 1)
            OVXTrace.Data(I) = TwoByteValue
        Next

        Dim FiberNumber(15) As Byte
        ' The 16 bytes directly after the samples hold the fiber name field.
        For I As UInt16 = 0 To 15
            FiberNumber(I) = FileData(I + 8128)
        Next

        Dim enc As New System.Text.ASCIIEncoding
        Dim FiberName As String

        ' The ASCII decode keeps every byte, including any trailing null bytes, because the name
        ' is not trimmed. Bytes above 127 decode as '?'.
        FiberName = enc.GetString(FiberNumber)

        'Find the first occurance of the '.' symbol
        Dim ClassName As String = "Error"
        ' The scan stops at index 12 so the three characters after a '.' (46) stay inside the
        ' 16-byte array. For example, "AB.123" finds '.' at 2 and gives "123". With no '.',
        ' "Error" is written.
        For I As Integer = 0 To 12
            If FiberNumber(I) = 46 Then
                'Name contains a period; 3 digits follow; record them...
                ClassName = ChrW(FiberNumber(I + 1)) & ChrW(FiberNumber(I + 2)) & ChrW(FiberNumber(I + 3))
                Exit For
            End If
        Next


        'Laser
        OVXTrace.Laser = FileData(8144)
        OVXTrace.Laser = OVXTrace.Laser << 8
        ' Adding the low byte after the shift gives the same value as an Or, because the shifted
        ' value has its low eight bits clear.
        OVXTrace.Laser += FileData(8145)

        'IOR
        OVXTrace.IOR = FileData(8146)
        OVXTrace.IOR = OVXTrace.IOR << 8
        OVXTrace.IOR += FileData(8147)

        'Pulse Width
        OVXTrace.PulseWidth = FileData(8148)

        'Range
        OVXTrace.Range = FileData(8149)

        'Averages
        OVXTrace.Averages = FileData(8150)
        OVXTrace.Averages = OVXTrace.Averages << 8
        OVXTrace.Averages += FileData(8151)

        'Current Average
        OVXTrace.CurrentAverage = FileData(8152)
        OVXTrace.CurrentAverage = OVXTrace.CurrentAverage << 8
        OVXTrace.CurrentAverage += FileData(8153)

        'Zero Offset
        OVXTrace.ZeroOffset = FileData(8154)
        OVXTrace.ZeroOffset = OVXTrace.ZeroOffset << 8
        OVXTrace.ZeroOffset += FileData(8155)

        'Time
        OVXTrace.Hour = FileData(8156)
        OVXTrace.Minute = FileData(8157)
        OVXTrace.Month = FileData(8158)
        OVXTrace.Day = FileData(8159)
        OVXTrace.Year = FileData(8160)


        Dim TimeStamp As Date
        Try
            TimeStamp = Date.Parse(OVXTrace.Month.ToString & "/" & OVXTrace.Day.ToString & "/" & OVXTrace.Year.ToString & " " & OVXTrace.Hour.ToString & ":" & OVXTrace.Minute.ToString, System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            TimeStamp = Now
        End Try

        'Error Correction: If Pulse Width is 5ns and range is 1 km then set last 32 points to zero...
        If OVXTrace.PulseWidth = 0 And OVXTrace.Range = 0 Then
            ' Indexes 4032 to 4063 are the last 32 of the 4064 samples.
            For I As UInt16 = 4032 To 4063
                OVXTrace.Data(I) = 0
            Next
        End If

        'Error Correction: If Pulse Width is 10ns and range is 1 km then set last 8 points to zero...
        'Error Correction: If Pulse Width is 5ns and range is 4 km then set last 8 points to zero...
        If (OVXTrace.PulseWidth = 0 And OVXTrace.Range = 1) Or (OVXTrace.PulseWidth = 1 And OVXTrace.Range = 0) Then
            For I As UInt16 = 4056 To 4063
                OVXTrace.Data(I) = 0
            Next
        End If

        ' For pulse code 1 with range 0 or 1, or pulse code 2 with range 0, only samples 4062 and
        ' 4063 are cleared.
        If (OVXTrace.PulseWidth = 1 And OVXTrace.Range = 1) Or (OVXTrace.PulseWidth = 2 And OVXTrace.Range = 0) Then
            For I As UInt16 = 4062 To 4063
                OVXTrace.Data(I) = 0
            Next
        End If

        ' Pulse code 3 at any range, or pulse code 2 with range 1, clears 386 samples, 3678 to
        ' 4063. The four conditions never overlap, so at most one block runs for any code pair.
        If (OVXTrace.PulseWidth = 3) Or (OVXTrace.PulseWidth = 2 And OVXTrace.Range = 1) Then
            For I As UInt16 = 3678 To 4063
                OVXTrace.Data(I) = 0
            Next
        End If


        'Write the data to a savefile
        SaveFile.WriteLine("[TTI Trace File]")

        SaveFile.WriteLine("[Name]")
        SaveFile.WriteLine(FiberName)
        SaveFile.WriteLine("[/Name]")

        SaveFile.WriteLine("[Wavelength]")
        SaveFile.WriteLine(OVXTrace.Laser)
        SaveFile.WriteLine("[/Wavelength]")

        SaveFile.WriteLine("[IOR]")
        SaveFile.WriteLine(OVXTrace.IOR)
        SaveFile.WriteLine("[/IOR]")

        Dim PulseWidth As String = "Unknown"
        ' The numeric pulse code is written as a label here, not as a duration like the OVXA
        ' output; codes above 3 give "Unknown".
        Select Case OVXTrace.PulseWidth
            Case 0 : PulseWidth = "Short"
            Case 1 : PulseWidth = "Medium"
            Case 2 : PulseWidth = "Long"
            Case 3 : PulseWidth = "Extended"
        End Select
        SaveFile.WriteLine("[PulseWidth]")
        SaveFile.WriteLine(PulseWidth)
        SaveFile.WriteLine("[/PulseWidth]")

        SaveFile.WriteLine("[Range]")
        ' Only range code 0 is "Short"; every other code, including unexpected ones, is written as
        ' "Long".
        If OVXTrace.Range = 0 Then SaveFile.WriteLine("Short") Else SaveFile.WriteLine("Long")
        SaveFile.WriteLine("[/Range]")

        SaveFile.WriteLine("[Averages]")
        SaveFile.WriteLine(OVXTrace.Averages)
        SaveFile.WriteLine("[/Averages]")

        SaveFile.WriteLine("[CurrentAverage]")
        SaveFile.WriteLine(OVXTrace.CurrentAverage)
        SaveFile.WriteLine("[/CurrentAverage]")

        SaveFile.WriteLine("[ZeroOffset]")
        SaveFile.WriteLine(OVXTrace.ZeroOffset)
        SaveFile.WriteLine("[/ZeroOffset]")

        SaveFile.WriteLine("[TimeStamp]")
        SaveFile.WriteLine(TimeStamp)
        SaveFile.WriteLine("[/TimeStamp]")

        'Write the trace data
        SaveFile.WriteLine("[TraceData]")
        ' All 4064 samples are written, including any cleared above, so the section length never
        ' varies.
        For I As UInt16 = 0 To 4063
            SaveFile.WriteLine(OVXTrace.Data(I))
        Next
        SaveFile.WriteLine("[/TraceData]")

        'Write the header data
        SaveFile.WriteLine("[Header_FiberID]")
        ' The three characters found after the '.' in the name field, or "Error", go in this
        ' section.
        SaveFile.WriteLine(ClassName)
        SaveFile.WriteLine("[/Header_FiberID]")

        SaveFile.Close()
        End Using

    End Sub

    Public Function BRRToBaudRate(BRR As Integer) As Integer
        ' Dividing with / yields a Double that is rounded to the nearest Integer on return. For
        ' example, BRR = 53 gives 100000000 / 432 ≈ 231481.48, returned as 231481.
        BRRToBaudRate = 100000000 / ((BRR + 1) * 8)
    End Function

End Class
