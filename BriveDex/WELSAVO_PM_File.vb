Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Parses a power-meter upload by locating the magic string and reading one 62-byte record relative
''' to it.
''' </summary>
Public Class WELSAVO_PM_File
    ' These are PMTestData_t structure offsets
    Public Const UploadSizeInBytes As Integer = 1056
    Public Const MagicString As String = "WELSAVO_PM_FILE"

    ' Magic prefix and fixed-width string field widths
    Private Const MagicFieldWidth As Integer = 16 ' the 15-character magic and its NUL
    Private Const MagicSearchWindow As Integer = 16

    ' Offsets into the 62-byte PMTestData_t record (relative to the start of the magic string)
    Private Const OffsetName As Integer = 16             ' name[17]
    Private Const OffsetGUID As Integer = 33             ' uint32
    Private Const OffsetProjectGUID As Integer = 37      ' uint32
    Private Const OffsetTimeStamp As Integer = 41        ' 5 x uint16 (year, month, day, hour, minute)
    Private Const OffsetWavelength As Integer = 51       ' uint16
    Private Const OffsetAbsolute As Integer = 53         ' int16, hundredths of dBm
    Private Const OffsetRelative As Integer = 55         ' int16, hundredths of dB
    Private Const OffsetModeFlag As Integer = 57         ' uint8, non-zero -> Relative mode
    Private Const OffsetThreshold As Integer = 58        ' int16, hundredths
    Private Const OffsetThresholdEnabled As Integer = 60 ' uint8
    Private Const OffsetPassFlag As Integer = 61         ' uint8, non-zero -> Pass
    Private Const RecordLength As Integer = 62 ' OffsetPassFlag + 1

    Private Const LevelScale As Double = 100.0

    Public Name As String = ""
    Public GUID As UInt32
    Public ProjectGUID As UInt32
    Public TimeStamp As DateTime = Now()
    Public WavelengthNm As Integer
    Public MeasurementDBm As Double
    Public RelativeDB As Double
    Public RelativeModeActive As Boolean
    Public ThresholdValue As Double
    Public ThresholdEnabled As Boolean
    Public Passed As Boolean

    Public ReadOnly Property ReferenceDBm As Double
        Get
            ' -12.34 dBm measured with -2.00 dB relative gives -10.34 dBm.
            Return MeasurementDBm - RelativeDB
        End Get
    End Property

    Private Data() As Byte
    Private Base As Integer
    Private Index As Integer

    ' Locate the "WELSAVO_PM_FILE" magic string in raw file bytes, searching up to MagicSearchWindow bytes
    ' from the start. Returns -1 if not found.
    Private Shared Function FindMagic(ByRef fileData() As Byte) As Integer
        If fileData Is Nothing Then
            Return -1
        End If

        Dim magicBytes() As Byte = Encoding.ASCII.GetBytes(WELSAVO_PM_File.MagicString)
        ' Tries offsets 0 through 16 inclusive. A file shorter than the magic makes the bound
        ' negative, so nothing is tried and -1 is returned.
        Dim maxOffset As Integer = Math.Min(WELSAVO_PM_File.MagicSearchWindow, fileData.Length - magicBytes.Length)

        For offset As Integer = 0 To maxOffset
            Dim matched As Boolean = True

            For i As Integer = 0 To magicBytes.Length - 1
                If fileData(offset + i) <> magicBytes(i) Then
                    matched = False
                    Exit For
                End If
            Next

            If matched Then
                Return offset
            End If
        Next

        Return -1
    End Function

    Public Shared Function LooksLikePMFile(ByRef fileData() As Byte) As Boolean
        Dim magicOffset As Integer = WELSAVO_PM_File.FindMagic(fileData)
        If magicOffset < 0 Then
            Return False
        End If
        ' The whole record must fit after the magic, not just the magic itself.
        Return magicOffset + WELSAVO_PM_File.RecordLength <= fileData.Length
    End Function

    ' Parse a PM data file from raw bytes. Locates the magic string then reads all fields
    ' relative to the start of the magic (Base). Returns False if the magic string or record cannot
    ' be found within fileData.
    Public Function Parse(ByRef fileData() As Byte) As Boolean
        ' Data is assigned only after both checks pass, so a failed Parse leaves the earlier
        ' fields untouched.
        Base = WELSAVO_PM_File.FindMagic(fileData)
        If Base < 0 Then
            Return False
        End If

        If Base + WELSAVO_PM_File.RecordLength > fileData.Length Then
            Return False
        End If

        Data = fileData
        ' Fields are read in sequence rather than through the offset constants, so the reads below
        ' must stay in the order 16, 33, 37, 41, 51, 53, 55, 57, 58, 60, 61.
        Index = Base + WELSAVO_PM_File.MagicFieldWidth

        ' Read fields
        Name = ReadFixedWidthString(17)
        GUID = ReadU32()
        ProjectGUID = ReadU32()
        ' Read Timestamp
        ParseTimeStamp()

        WavelengthNm = ReadU16()
        ' Signed hundredths: -1234 → -12.34.
        MeasurementDBm = ReadI16() / WELSAVO_PM_File.LevelScale
        RelativeDB = ReadI16() / WELSAVO_PM_File.LevelScale
        RelativeModeActive = (ReadU8() <> 0)
        ThresholdValue = ReadI16() / WELSAVO_PM_File.LevelScale
        ThresholdEnabled = (ReadU8() <> 0)
        Passed = (ReadU8() <> 0)

        Return True
    End Function

    ' Read a Timestamp object from the data stream.
    Private Sub ParseTimeStamp()
        Dim year As Integer = ReadU16() + 2000
        Dim month As Integer = ReadU16()
        Dim day As Integer = ReadU16()
        Dim hour As Integer = ReadU16()
        Dim minute As Integer = ReadU16()
        Try
            ' Invalid date fields fall back to the time of parsing.
            TimeStamp = New DateTime(year, month, day, hour, minute, 0)
        Catch ex As Exception
            TimeStamp = Now
        End Try
    End Sub


    ' Format a dB/dBm level value as a fixed-width string with explicit sign.
    Private Shared Function FormatLevel(ByVal value As Double) As String
        ' The sign is its own character and the magnitude is padded to 5: -3.5 → "- 3.50", 12.34 →
        ' " 12.34". Levels of 100 or more widen the field, and -0.004 prints as "- 0.00".
        Dim sign As String = If(value < 0, "-", " ")
        Return sign & Math.Abs(value).ToString("0.00", CultureInfo.InvariantCulture).PadLeft(5)
    End Function

    ' Generate the CSV lines from the parsed values. This is as dumb as possible
    Public Function ToCsvLines() As String()
        Dim lines As New List(Of String)()
        Dim modeText As String = If(RelativeModeActive, "Relative (dB)", "Absolute (dBm)")
        Dim unitText As String = If(RelativeModeActive, "dB", "dBm")
        Dim resultText As String = If(Passed, "Pass", "Fail")

        lines.Add("Power Meter Test Report")
        lines.Add(Name)
        lines.Add("")
        lines.Add("Operator,,Location A,,Date," & TimeStamp.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
        lines.Add("Job ID,,Location B,,Company Name,")
        lines.Add("Cable ID,,Model/Serial,,Notes,")
        lines.Add("")
        lines.Add("Display Mode," & modeText)
        lines.Add("Pass/Fail Analysis," & If(ThresholdEnabled, "Enabled", "Disabled"))
        ' The threshold unit follows the display mode.
        lines.Add("Pass Threshold," & FormatLevel(ThresholdValue) & " " & unitText)
        lines.Add("Result," & resultText)
        lines.Add("")
        lines.Add("Wavelength,dBm (Power),dB (Relative),Reference (dBm),P/F")
        lines.Add(WavelengthNm.ToString(CultureInfo.InvariantCulture) & "," & FormatLevel(MeasurementDBm) & " dBm," & FormatLevel(RelativeDB) & " dB," & FormatLevel(ReferenceDBm) & " dBm," & resultText)

        Return lines.ToArray()
    End Function

    ' Save the CSV
    Public Sub SaveAsCsv(ByVal savePath As String)
        ' Overwrites any existing file at savePath.
        File.WriteAllLines(savePath, ToCsvLines())
    End Sub

    '*************************************
    ' Low level stuff - serialization, e.g.
    '************************************
    Private Function ReadU8() As Byte
        Dim ret As Byte = Data(Index)
        Index += 1
        Return ret
    End Function

    Private Function ReadU16() As UInt16
        ' Big-endian, as are all multi-byte fields in the record.
        Dim ret As UInt16 = CUShort(CInt(Data(Index)) << 8 Or Data(Index + 1))
        Index += 2
        Return ret
    End Function

    Private Function ReadI16() As Int16
        Dim rawValue As UInt16 = ReadU16()
        Return BitConverter.ToInt16(BitConverter.GetBytes(rawValue), 0)
    End Function

    Private Function ReadU32() As UInt32
        Dim ret As UInt32
        ret = CUInt(Data(Index)) << 24 Or CUInt(Data(Index + 1)) << 16 _
            Or CUInt(Data(Index + 2)) << 8 Or Data(Index + 3)
        Index += 4
        Return ret
    End Function

    Private Function ReadFixedWidthString(ByVal width As Integer) As String
        ' Decodes the full width first, then cuts at the first NUL. Bytes above 127 decode as '?'.
        Dim value As String = Encoding.ASCII.GetString(Data, Index, width)
        Index += width

        Dim nullIndex As Integer = value.IndexOf(ChrW(0))
        If nullIndex >= 0 Then
            value = value.Substring(0, nullIndex)
        End If

        Return value.Trim().TrimEnd(ChrW(13), ChrW(10))
    End Function


End Class
