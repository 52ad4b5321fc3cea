Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()> Public Class OSA_File_Class

    '' Methods.
    Public Function SerializeToFile(ByVal Path As String) As Boolean

        ' SerializeToFile refuses to write before a Load has succeeded, so a default-constructed
        ' instance is never written; False means either nothing was loaded or the write threw.
        If Loaded = False Then Return False

        Dim BF As New BinaryFormatter

        Try
            Using Stream As FileStream = File.OpenWrite(Path)
                ' The whole object is written, including the private Loaded and DWDM flags and
                ' HeaderData, which is what lets DeserializeFromFile restore a complete instance
                ' later.
                BF.Serialize(Stream, Me)
            End Using
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function
    Public Function DeserializeFromFile(ByVal Path As String) As Boolean

        ' The binder restricts which types the stream may name, so a raw instrument file or
        ' foreign data makes Deserialize throw, and the Catch below turns that into False.
        Dim BF As New BinaryFormatter With {.Binder = New OsaFileBinder}

        Try
            Using Stream As FileStream = File.OpenRead(Path)
                Dim temp_OSA_FILE As OSA_File_Class
                ' The result goes into a temporary because a method cannot replace the instance it
                ' runs on; CopyFrom then moves every field, Loaded included, into Me.
                temp_OSA_FILE = BF.Deserialize(Stream)
                CopyFrom(temp_OSA_FILE)
            End Using
        Catch
            Return False
        End Try

        Return True

    End Function
    Public Function Load(Optional ByVal newFilePath As String = "") As Boolean

        ' An empty argument keeps the previous FilePath, so Load() with no argument reloads the
        ' same file.
        If newFilePath <> "" Then FilePath = newFilePath

        If FilePath = "" Then Return False

        ' The saved serialized format is tried first, and the raw instrument bytes are parsed only
        ' when that fails. After a successful deserialization, FilePath holds the path stored in
        ' the saved object, not newFilePath.
        If DeserializeFromFile(FilePath) = False Then
            Dim data() As Byte

            Try
                data = IO.File.ReadAllBytes(FilePath)
            Catch ex As Exception
                ' Only a read failure shows a message; a file that is read but not recognised
                ' returns False silently.
                MessageBox.Show("Could not read file")
                Return False
            End Try

            Try
                ' An empty file throws on data(0), and a too-short file throws inside a parser;
                ' both are caught below. Fields that were parsed before the exception keep their
                ' new values.
                If ChrW(data(0)) = "T" Then
                    Loaded = Load_DWDM(data)
                ElseIf ChrW(data(0)) = "N" Then
                    Loaded = Load_CWDM(data)
                Else
                    Loaded = False
                End If
            Catch ex As Exception
                Loaded = False
            End Try
        End If

        Return Me.Loaded
    End Function
    ''' <summary>
    ''' Save writes the serialized form to FilePath even when the data came from a raw instrument
    ''' file, so the next Load of that path succeeds through DeserializeFromFile.
    ''' </summary>
    Public Function Save() As Object
        If Loaded = False Then Return False

        Return SerializeToFile(FilePath)
    End Function

    '' Properties.

    '' Public properties.
    Public FilePath As String
    Public Name As String
    Public Timestamp As Date
    Public TotalPower As Double
    Public HighPowerFlag As Boolean
    Public HighResFlag As Boolean

    ''' <summary>
    ''' The arrays have 101 slots, indices 0 to 100. Both parsers store channel n at index n,
    ''' starting from 1, and leave index 0 at zero.
    ''' </summary>
    Public GraphDataX() As Double = New Double(100) {}
    Public GraphDataY() As Double = New Double(100) {}
    Public GraphDataZ() As Double = New Double(100) {}

    Public NumChannels As Integer
    Public ITUChannels As Boolean
    Public Frequency() As Double = New Double(100) {}
    Public Pow() As Double = New Double(100) {}
    Public Min() As Double = New Double(100) {}
    Public Max() As Double = New Double(100) {}
    Public Avg() As Double = New Double(100) {}

    Public PassThresholdHigh As Double
    Public PassThresholdLow As Double

    Public Version As UInt32

    Public HeaderData As HeaderClass

    '' Private properties.
    Private Loaded As Boolean = False
    Private DWDM As Boolean = False

    Sub New()
        Dim i As Integer

        FilePath = ""
        Name = ""
        Timestamp = Nothing
        ' -99.99 is the same value Load_DWDM treats as an empty channel. Load_CWDM never sets
        ' TotalPower, so it keeps whatever value it already had.
        TotalPower = -99.99
        HighPowerFlag = False
        HighResFlag = False
        NumChannels = 0
        ITUChannels = False
        PassThresholdHigh = 0
        PassThresholdLow = 0
        HeaderData = New HeaderClass

        For i = 0 To GraphDataX.Length - 1
            GraphDataX(i) = 0
            GraphDataY(i) = 0
            GraphDataZ(i) = 0
        Next

        For i = 0 To Frequency.Length - 1
            Frequency(i) = 0
            Pow(i) = 0
            Min(i) = 0
            Max(i) = 0
            Avg(i) = 0
        Next

    End Sub

    ''' <summary>
    ''' The arrays are cloned and HeaderData is built through the HeaderClass constructor, so this
    ''' instance shares no arrays with original. Every field, FilePath and the private flags
    ''' included, is taken from original.
    ''' </summary>
    Public Sub CopyFrom(ByVal original As OSA_File_Class)
        ' Basic properties
        Me.FilePath = original.FilePath
        Me.Name = original.Name
        Me.Timestamp = original.Timestamp
        Me.TotalPower = original.TotalPower
        Me.HighPowerFlag = original.HighPowerFlag
        Me.HighResFlag = original.HighResFlag

        ' Array properties (need to be copies by value)
        Me.GraphDataX = CType(original.GraphDataX.Clone(), Double())
        Me.GraphDataY = CType(original.GraphDataY.Clone(), Double())
        Me.GraphDataZ = CType(original.GraphDataZ.Clone(), Double())
        Me.NumChannels = original.NumChannels
        Me.ITUChannels = original.ITUChannels

        ' More array properties
        Me.Frequency = CType(original.Frequency.Clone(), Double())
        Me.Pow = CType(original.Pow.Clone(), Double())
        Me.Min = CType(original.Min.Clone(), Double())
        Me.Max = CType(original.Max.Clone(), Double())
        Me.Avg = CType(original.Avg.Clone(), Double())

        ' Threshold properties
        Me.PassThresholdHigh = original.PassThresholdHigh
        Me.PassThresholdLow = original.PassThresholdLow

        ' Version
        Me.Version = original.Version

        ' HeaderData
        Me.HeaderData = New HeaderClass(original.HeaderData)

        ' Private flags
        Me.Loaded = original.Loaded
        Me.DWDM = original.DWDM
    End Sub

    ''' <summary>
    ''' Reads a DWDM file. Byte 0 is checked by Load and bytes 1 to 11 here. Then come the version
    ''' at 13, the timestamp at 17 to 31, the name from 32, the thresholds at 58 and 60, the total
    ''' power at 65, and 100 ten-byte records from 67. All values are signed 16-bit, high byte
    ''' first, in hundredths. The last record ends at byte 1066, so a file needs at least 1067
    ''' bytes.
    ''' </summary>
    Private Function Load_DWDM(ByRef data() As Byte) As Boolean
        Dim i As Integer

        ' Assume no channels.
        NumChannels = 0

        ' Check that we can indeed hande this file.
        If data(1) <> Asc("T") Then Return False
        If data(2) <> Asc("I") Then Return False
        If data(3) <> Asc(" ") Then Return False
        If data(4) <> Asc("8") Then Return False
        If data(5) <> Asc("1") Then Return False
        If data(6) <> Asc("0") Then Return False
        If data(7) <> Asc("0") Then Return False
        If data(8) <> Asc(" ") Then Return False
        If data(9) <> Asc("O") Then Return False
        If data(10) <> Asc("S") Then Return False
        If data(11) <> Asc("A") Then Return False

        ' Begin channels readings.
        ITUChannels = True
        DWDM = True

        ' Version.
        getVersion(data, 13)

        ' Date and time.
        getDate(data, 17)

        ' Get the name.
        getName(data, 32)

        ' Passing thresholds.
        getPassThresholdHigh(data, 58)
        getPassThresholdLow(data, 60)

        ' Total power.
        TotalPower = getInt16(data, 65) / 100.0R

        For i = 0 To 99
            ' Record i starts at 67 + 10i and fills slot i + 1; for example, i = 2 reads Pow from
            ' bytes 87 and 88 into Pow(3).
            Pow(i + 1) = getInt16(data, (i * 10) + 67) / 100.0R
            Frequency(i + 1) = getInt16(data, (i * 10) + 69) / 100.0R
            Min(i + 1) = getInt16(data, (i * 10) + 71) / 100.0R
            Max(i + 1) = getInt16(data, (i * 10) + 73) / 100.0R
            Avg(i + 1) = getInt16(data, (i * 10) + 75) / 100.0R
        Next

        NumChannels = 100

        ' Counts channels up to the first power equal to -99.99, which is a raw value of -9999. If
        ' Pow(4) is the first such value, NumChannels is 3; if none is, NumChannels stays 100.
        ' Records after that marker are still stored in the arrays.
        For i = 1 To 100
            If Me.Pow(i) = -99.99 Then
                NumChannels = i - 1
                Exit For
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' Reads a CWDM file with the same header check and field offsets up to the name, thresholds at
    ''' 51 and 53, and 18 fifteen-byte records from 57. Each record holds a 4-byte float power at
    ''' +0, a 32-bit frequency in thousandths at +4, a skipped byte at +8, and Min, Max and Avg at
    ''' +9, +11 and +13. The last record ends at byte 326.
    ''' </summary>
    Private Function Load_CWDM(ByRef data() As Byte) As Boolean
        Dim i As Integer
        Dim bytes() As Byte
        Dim pow_int32 As UInt32

        ' Assume no channels.
        NumChannels = 0

        ' Check that we can indeed hande this file.
        If data(1) <> Asc("E") Then Return False
        If data(2) <> Asc("W") Then Return False
        If data(3) <> Asc(" ") Then Return False
        If data(4) <> Asc("8") Then Return False
        If data(5) <> Asc("2") Then Return False
        If data(6) <> Asc("0") Then Return False
        If data(7) <> Asc("0") Then Return False
        If data(8) <> Asc(" ") Then Return False
        If data(9) <> Asc("O") Then Return False
        If data(10) <> Asc("S") Then Return False
        If data(11) <> Asc("A") Then Return False

        ' Begin channels readings.
        NumChannels = 18
        ITUChannels = False
        DWDM = False

        ' Version.
        getVersion(data, 13)

        ' Date and time.
        getDate(data, 17)

        ' Get the name.
        getName(data, 32)

        ' Passing thresholds.
        getPassThresholdHigh(data, 51)
        getPassThresholdLow(data, 53)

        For i = 0 To 17
            ' BitConverter reads in host byte order, so reversing the word and writing it back
            ' gives ToSingle the bytes in reverse file order. This decodes a float stored high
            ' byte first on a little-endian host; for example, 3F 80 00 00 gives 1.0.
            pow_int32 = ReverseEndian(BitConverter.ToUInt32(data, (i * 15) + 57))
            bytes = BitConverter.GetBytes(pow_int32)
            Pow(i + 1) = BitConverter.ToSingle(bytes, 0)
            ' The value is unsigned and high byte first; for example, a raw 1551000 becomes
            ' 1551.0.
            Frequency(i + 1) = getUint32(data, (i * 15) + 61) / 1000.0R
            Min(i + 1) = getInt16(data, (i * 15) + 66) / 100.0R
            Max(i + 1) = getInt16(data, (i * 15) + 68) / 100.0R
            Avg(i + 1) = getInt16(data, (i * 15) + 70) / 100.0R
        Next

        Return True

    End Function

    ''' <summary>
    ''' Gets only the timestamp of a file without loading it into the caller's instance. It uses the
    ''' serialized Timestamp if there is one, otherwise it parses bytes 17 to 31. It falls back to
    ''' today at midnight when parsing fails, and to Date.Now when the read fails or the file is
    ''' shorter than 32 bytes. The instance getDate instead falls back to Date.Now.
    ''' </summary>
    Public Shared Function getDate(path As String) As Date

        Dim OSA_Temp As New OSA_File_Class

        If OSA_Temp.DeserializeFromFile(path) Then

            getDate = OSA_Temp.Timestamp

        Else

            Try

                Dim data() As Byte
                data = System.IO.File.ReadAllBytes(path)

                Dim str As String = ""
                Dim c As Char() = New Char(-1) {}
                Array.Resize(c, 15)
                Dim i As Integer

                ' Date and time.
                For i = 0 To 14
                    c(i) = ChrW(data(17 + i))
                Next

                str = New String(c)

                Try

                    getDate = Convert.ToDateTime(str)

                Catch ex As Exception

                    getDate = New Date(Now.Year, Now.Month, Now.Day)

                End Try

            Catch ex As Exception

                getDate = Date.Now

            End Try

        End If

    End Function
    ''' <summary>
    ''' Copies at most 17 bytes, stopping at the first zero byte, with each byte becoming the
    ''' character of the same code. The bytes A, B, 0 give "AB"; 17 non-zero bytes give all 17
    ''' characters.
    ''' </summary>
    Public Sub getName(ByRef data() As Byte, ByVal i As Integer)
        Dim j As Integer
        Dim c() As Char = {}
        Dim Name_Length As Integer = 0
        Array.Resize(c, 17)
        For j = 0 To 16
            If data(i + j) = 0 Then Exit For
            c(j) = ChrW(data(i + j))
            Name_Length += 1
        Next
        Array.Resize(c, Name_Length)
        Name = New String(c)
    End Sub
    ''' <summary>
    ''' Builds the value from four bytes, high byte first; for example, 0, 0, 1, 2 gives 258.
    ''' </summary>
    Public Sub getVersion(ByRef data() As Byte, ByVal i As Integer)
        Version = data(i)
        Version <<= 8
        Version = Version Or data(i + 1)
        Version <<= 8
        Version = Version Or data(i + 2)
        Version <<= 8
        Version = Version Or data(i + 3)
    End Sub
    ''' <summary>
    ''' Convert.ToDateTime parses with the current culture, and a parse failure gives Date.Now. Data
    ''' shorter than i + 15 throws in the loop, outside the Try, so the caller sees the exception.
    ''' </summary>
    Public Sub getDate(ByRef data() As Byte, ByVal i As Integer)
        Dim str As String = ""
        Dim c() As Char = {}
        Array.Resize(c, 15)
        Dim j As Integer

        ' Date and time.
        For j = 0 To 14
            c(j) = ChrW(data(i + j))
        Next

        str = New String(c)
        Try
            Timestamp = Convert.ToDateTime(str)
        Catch ex As Exception
            Timestamp = Date.Now
        End Try
    End Sub
    Public Sub getPassThresholdHigh(ByRef data() As Byte, ByVal i As Integer)
        PassThresholdHigh = getInt16(data, i) / 100.0R
    End Sub
    Public Sub getPassThresholdLow(ByRef data() As Byte, ByVal i As Integer)
        PassThresholdLow = getInt16(data, i) / 100.0R
    End Sub
    ''' <summary>
    ''' The high byte comes first and the result is signed: FC 18 gives -1000, which the callers
    ''' divide by 100 to get -10.0.
    ''' </summary>
    Public Function getInt16(ByRef data() As Byte, ByVal i As Integer) As Int16
        Return (CShort(data(i)) << 8) Or data(i + 1)
    End Function
    Public Function getUint16(ByRef data() As Byte, ByVal i As Integer) As UInt16
        Return (CUShort(data(i)) << 8) Or data(i + 1)
    End Function
    Public Function getUint32(ByRef data() As Byte, ByVal i As Integer) As UInt32
        getUint32 = CUInt(data(i)) << 8
        getUint32 = getUint32 Or data(i + 1)
        getUint32 = getUint32 << 8
        getUint32 = getUint32 Or data(i + 2)
        getUint32 = getUint32 << 8
        getUint32 = getUint32 Or data(i + 3)
    End Function
    Public Function ReverseEndian(ByVal i As UInt32) As UInt32
        Dim bytes() As Byte = BitConverter.GetBytes(i)
        Array.Reverse(bytes)
        Return BitConverter.ToUInt32(bytes, 0)
    End Function

    ' SerializeToFile writes only these two classes, so a file that names any other type is not
    ' read as a saved OSA file.
    Private Class OsaFileBinder
        Inherits Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Only typeName is compared and assemblyName is ignored. Throwing here makes Deserialize
        ''' fail, so Load falls back to parsing the raw bytes.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            If typeName = GetType(OSA_File_Class).FullName Then Return GetType(OSA_File_Class)
            If typeName = GetType(HeaderClass).FullName Then Return GetType(HeaderClass)
            Throw New Runtime.Serialization.SerializationException(typeName)
        End Function
    End Class

End Class
