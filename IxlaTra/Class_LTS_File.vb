Imports System.IO
Imports System.Text
Imports System.Globalization
Imports MyToolbox

''' <summary>
''' Holds one power meter result file, either binary (.lts) or Power Meter Test Report (.csv). The
''' constructors always create all four measurement slots, and valid, parseError and format only
''' mean something after parse has run.
''' </summary>
Public Class Class_LTS_File

    Public filePath As String
    Public raw() As Byte
    Public version As UInteger = 0
    Public measurements(3) As LTS_Measurement
    Public time As LTS_Time
    Public valid As Boolean
    Public parseError As String
    Public format As LTS_File_Format = LTS_File_Format.Unknown

    ' Power Meter Test Reports start with a fixed banner line.
    Private Const PowerMeterCSVHeader As String = "Power Meter Test Report"

    ''' <summary>
    ''' Creates all four measurements and an empty raw array so that parse and sortMeasurements
    ''' never see Nothing. The object stays invalid until a parse succeeds.
    ''' </summary>
    Sub New()
        measurements(0) = New LTS_Measurement
        measurements(1) = New LTS_Measurement
        measurements(2) = New LTS_Measurement
        measurements(3) = New LTS_Measurement
        time = New LTS_Time
        ReDim raw(-1)
        valid = False
    End Sub

    Sub New(ByRef data() As Byte)
        MyClass.New()
        filePath = ""
        ' On the empty raw array this only sizes it. The bytes are copied, so later changes to the
        ' caller's array do not reach raw. An empty input gives a zero-length raw, which parse
        ' reports as header not found.
        ReDim Preserve raw(data.Length - 1)
        Array.Copy(data, raw, data.Length)
        parse()
    End Sub

    Sub New(path As String)
        MyClass.New()
        filePath = path
        ' If the file cannot be read, the exception propagates out of the constructor and parse
        ' never runs.
        raw = File.ReadAllBytes(path)
        parse()
    End Sub

    ''' <summary>
    ''' Parses the file, auto detecting binary measurement
    ''' files (.lts) and Power Meter Test Report (.csv) text files.
    ''' </summary>
    Public Function parse() As Boolean

        ' Reset first so that a repeated parse cannot leave an earlier result marked valid.
        parseError = ""
        valid = False
        format = LTS_File_Format.Unknown

        If IsNothing(raw) OrElse raw.Length = 0 Then
            parseError = My.Resources.str_Header_not_found
            Return False
        Else
            Dim text As String = rawAsText()

            ' The banner may appear anywhere in the text, in any case. Any file containing it is
            ' sent to the CSV parser, even a binary one.
            If text.IndexOf(PowerMeterCSVHeader, StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return parsePowerMeterCSV(text)
            Else
                Return parseBinary()
            End If
        End If

    End Function

    ''' <summary>
    ''' Gets the file contents as ASCII text, used for the text based formats.
    ''' </summary>
    Private Function rawAsText() As String

        ' ASCII decoding turns bytes above 127 into "?". Trailing NUL and Ctrl-Z (26) padding is
        ' trimmed so that it does not end up in the last field.
        Return Encoding.ASCII.GetString(raw).TrimEnd(ChrW(0), ChrW(26))

    End Function

    ''' <summary>
    ''' Parses a binary .lts measurement file.
    ''' </summary>
    Private Function parseBinary() As Boolean

        Dim i As UInteger = 0
        Dim lts_header() As Byte = "7000_A_LTS".ToByteArray_ASCII()

        ' searching for header pattern
        If Not raw.HasBytePattern(lts_header, i) Then
            parseError = My.Resources.str_Header_not_found
            Return False
        Else
            ' i now contains the file pointer position of given header, now jump to file format version
            i += "7000_A_LTS".Length + 1
            ' The skip covers the header text plus one following byte. The values are stored
            ' big-endian, while BitConverter reads in machine order, hence ReverseEndian. A file
            ' too short for this or any later read throws from BitConverter, and nothing here
            ' catches it.
            version = ReverseEndian(BitConverter.ToUInt32(raw, i))

            ' find next data position
            i += 4

            ' Each filter record is 7 bytes: wavelength (2), absolute (2, signed), reference (2,
            ' signed) and the relative flag (1). The four records take 28 bytes after the version.
            For j = 0 To 3  ' 4 wavelength filters
                measurements(j).wavelength = ReverseEndian(BitConverter.ToUInt16(raw, i))
                i += 2

                ' power levels and stuff
                Dim absolute_raw As Int16 = ReverseEndian(BitConverter.ToInt16(raw, i))
                i += 2
                Dim reference_raw As Int16 = ReverseEndian(BitConverter.ToInt16(raw, i))
                i += 2
                ' Any nonzero byte reads as True.
                measurements(j).relativeFlag = BitConverter.ToBoolean(raw, i)
                i += 1

                ' Levels are stored in hundredths, so a raw value of -1234 becomes -12.34.
                measurements(j).absolute = Math.Round(absolute_raw / 100.0, 2)
                measurements(j).reference = Math.Round(reference_raw / 100.0, 2)
                ' Raw Int16.MinValue (-32768) scales to -327.68. That value is replaced by 0, so
                ' relative then equals absolute.
                If measurements(j).reference = -327.68 Then measurements(j).reference = 0
                ' For example, -12.34 - (-3.10) = -9.24. The second rounding removes
                ' floating-point residue left by the subtraction.
                measurements(j).relative = measurements(j).absolute - measurements(j).reference
                measurements(j).relative = Math.Round(measurements(j).relative, 2)
            Next

            ' date and time
            time.vbDateTime = Now

            ' Must run after all four records are filled. The order comes from LTS_Measurement's
            ' own comparison.
            sortMeasurements()

            format = LTS_File_Format.Binary_7000A
            valid = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Parses a Power Meter Test Report (.csv) file.
    ''' </summary>
    Private Function parsePowerMeterCSV(text As String) As Boolean

        ' CRLF is replaced before lone CR, otherwise every CRLF would turn into a line plus an
        ' empty line.
        Dim lines() As String = text.Replace(Chr(13) & Chr(10), Chr(10)).Replace(Chr(13), Chr(10)).Split(Chr(10))
        Dim m As LTS_Measurement = measurements(0)
        Dim foundResult As Boolean = False
        Dim hasRefLevel As Boolean = False
        'reference power level of the file
        Dim refLevel As Double = 0
        'assume that the file contains a single measurement
        For i As Integer = 0 To lines.Length - 1
            ' Fields are split on every comma, with no quote handling.
            Dim fields() As String = lines(i).Split(",")
            Dim key As String = fields(0).Trim()

            ' Keyed rows may come in any order. A repeated key overwrites the earlier value.
            If key.Equals("Display Mode", StringComparison.OrdinalIgnoreCase) AndAlso fields.Length > 1 Then
                'Relative modes are "Relative" and "Relative(dB)"
                m.relativeFlag = fields(1).IndexOf("Relative", StringComparison.OrdinalIgnoreCase) >= 0
            ElseIf key.Equals("Pass/Fail Analysis", StringComparison.OrdinalIgnoreCase) AndAlso fields.Length > 1 Then
                m.thresholdEnabled = (fields(1).Trim().Equals("Enabled", StringComparison.OrdinalIgnoreCase))
            ElseIf key.Equals("Pass Threshold", StringComparison.OrdinalIgnoreCase) AndAlso fields.Length > 1 Then
                ' A field without digits leaves hasThreshold False and thresholdValue 0.
                m.hasThreshold = tryParseLevel(fields(1), m.thresholdValue)
            ElseIf key.Equals("Result", StringComparison.OrdinalIgnoreCase) AndAlso fields.Length > 1 Then
                m.passed = (fields(1).Trim().Equals("Pass", StringComparison.OrdinalIgnoreCase))
            ElseIf key.Equals("Operator", StringComparison.OrdinalIgnoreCase) AndAlso fields.Length > 5 Then
                Dim timestamp As DateTime
                If DateTime.TryParse(fields(5).Trim(), CultureInfo.InvariantCulture, DateTimeStyles.None, timestamp) Then
                    time.vbDateTime = timestamp
                    time.year = timestamp.Year
                    time.month = timestamp.Month
                    time.date_ = timestamp.Day
                    time.hours = timestamp.Hour
                    time.minutes = timestamp.Minute
                End If
            ElseIf key.StartsWith("Wavelength", StringComparison.OrdinalIgnoreCase) AndAlso Not foundResult Then
                'The column header row is followed by one row per wavelength.
                For r As Integer = i + 1 To lines.Length - 1
                    Dim row() As String = lines(r).Split(",")
                    If row(0).Trim().Length = 0 Then Continue For

                    Dim wavelength As Double = 0
                    ' Blank rows are skipped above, but the first malformed row ends the search. A
                    ' failed tryParseLevel still sets m.absolute to 0.
                    If Not tryParseLevel(row(0), wavelength) OrElse (wavelength <= 0 Or wavelength > UInt16.MaxValue) OrElse
                        row.Length < 2 OrElse Not tryParseLevel(row(1), m.absolute) Then Exit For

                    ' CType rounds halves to even: 1550.5 becomes 1550, 1551.5 becomes 1552.
                    m.wavelength = CType(wavelength, UInt16)
                    m.absolute = Math.Round(m.absolute, 2)

                    Dim relativeData As Double = 0
                    ' Without a relative column, m.relative keeps its prior value.
                    If row.Length > 2 AndAlso tryParseLevel(row(2), relativeData) Then m.relative = Math.Round(relativeData, 2)
                    If row.Length > 3 Then hasRefLevel = tryParseLevel(row(3), refLevel)
                    foundResult = True
                    ' Only the first data row is read, giving a single-wavelength result.
                    Exit For
                Next
            End If
        Next

        If Not foundResult Then
            parseError = My.Resources.str_Header_not_found
            Return False
        Else
            'in case the reference power level is missing, calculate it from the absolute and the relative levels
            If hasRefLevel Then
                m.reference = Math.Round(refLevel, 2)
            Else
                ' For example, absolute -12.34 and relative -9.24 give a reference of -3.10.
                m.reference = Math.Round(m.absolute - m.relative, 2)
            End If

            format = LTS_File_Format.PowerMeterCSV
            valid = True
            Return True
        End If

    End Function

    ''' <summary>
    ''' Parses a numeric value of the kind used by the Power Meter Test Report
    ''' measurement fields, ignoring units, degree signs and separators.
    ''' </summary>
    Private Shared Function tryParseLevel(field As String, ByRef value As Double) As Boolean

        ' Set before any check so that every False return leaves 0.
        value = 0
        If field Is Nothing Then Return False

        Dim digits As New Text.StringBuilder()
        ' Everything except digits, "+", "-" and "." is dropped, so "-12.34 dBm" becomes -12.34
        ' and "1,550 nm" becomes 1550. Numbers sharing one field merge, e.g. "1310/1550" becomes
        ' 13101550.
        For Each c As Char In field
            If Char.IsDigit(c) Or c = "-"c Or c = "+"c Or c = "."c Then digits.Append(c)
        Next

        If digits.Length = 0 Then Return False
        Return Double.TryParse(digits.ToString(), Globalization.NumberStyles.Float,
                               CultureInfo.InvariantCulture, value)

    End Function

    ''' <summary>
    ''' Sorts the array of measurements by wavelength
    ''' </summary>
    Public Sub sortMeasurements()

        ' Uses LTS_Measurement's comparison. If that type has no comparer, Array.Sort throws.
        Array.Sort(measurements)

    End Sub

    ''' <summary>
    ''' Reverses a 16-bit integer endianness
    ''' </summary>
    Public Function ReverseEndian(ByVal i As Int16) As Int16

        ' Always swaps the two bytes, regardless of the byte order of the machine.
        Dim b() As Byte = BitConverter.GetBytes(i)
        Array.Reverse(b)
        Return BitConverter.ToInt16(b, 0)

    End Function

    ''' <summary>
    ''' Reverses a 16-bit unsigned integer endianness
    ''' </summary>
    Public Function ReverseEndian(ByVal i As UInt16) As UInt16

        Dim b() As Byte = BitConverter.GetBytes(i)
        Array.Reverse(b)
        Return BitConverter.ToUInt16(b, 0)

    End Function

    ''' <summary>
    ''' Reverses a 32-bit unsigned integer endianness
    ''' </summary>
    Public Function ReverseEndian(ByVal i As UInt32) As UInt32

        Dim b() As Byte = BitConverter.GetBytes(i)
        Array.Reverse(b)
        Return BitConverter.ToUInt32(b, 0)

    End Function

End Class
