Imports System.IO
Imports System.Text

''' <summary>
''' Builds instrument uploads byte by byte from the layouts in WELSAVO_OTDR_File.vb and
''' WELSAVO_PM_File.vb. All multi-byte fields are big-endian. WriteSamples puts one of each in a
''' folder for trying the example and the program by hand.
''' </summary>
Public Class BriveDexUploads

    ' The sample trace: 8000 points at 0.5 m, a splice at 2000, a connector at 4000 and the end at
    ' 6000, with noise to 8000 and 1s (filler) after that.
    Public Const SamplePoints As Integer = 8000

    ''' <summary>
    ''' A 42240-byte OTDR upload: range 4 km, 193.41 THz (1550 nm), 100 ns, optional threshold
    ''' and event blocks, and trailer 0 (none), 1 (0xF001, IOR 1.475) or 2 (0xF002, IOR 1.475,
    ''' 8000 points and 0.5 m). reversed measures the fibre from its far end: the connector
    ''' event comes at 2000 and the splice event at 4000 (the trace samples stay as they are).
    ''' </summary>
    Public Shared Function OtdrUpload(Optional thresholds As Boolean = True, Optional events As Boolean = True,
                                      Optional trailer As Integer = 2, Optional range As Integer = 4,
                                      Optional frequency As Integer = 19341, Optional spliceLoss As Integer = 300,
                                      Optional name As String = "Fiber 12", Optional reversed As Boolean = False) As Byte()
        Dim b As New List(Of Byte)
        b.Add(&HAA)
        Text(b, name, 17)
        U32(b, 1001) : U32(b, 2002)
        For Each v In {24, 5, 6, 7, 8} ' 2024-05-06 07:08
            U16(b, v)
        Next
        For Each v In {range, frequency, 100, 64, frequency} ' the wavelength repeats the frequency: tunable
            U16(b, v)
        Next
        If thresholds Then
            U16(b, &HABDC)
            b.AddRange(New Byte() {1, 1, 1, 1, 1, 1, 1, 1})
            For Each v In {350, 750, -40000, 400, 10000, 3000, 500, 27000}
                U32(b, v)
            Next
        End If
        If events Then
            U16(b, &HABDD)
            Dim slots = {({If(reversed, 4000, 2000), 1, spliceLoss, 0}), ({If(reversed, 2000, 4000), 0, 500, -45000}), ({6000, 3, 0, -30000}), ({6000, 4, 800, 0})}
            Dim labels = {"Splice", "Connector", "End", "Link"}
            For i = 0 To 19
                Dim s = If(i < slots.Length, slots(i), New Integer() {0, 0, 0, 0})
                U32(b, s(0)) : U16(b, s(1))
                Text(b, If(i < slots.Length, labels(i), ""), 16)
                U16(b, 0) : U32(b, s(2)) : U16(b, 0) : U16(b, 200)
                U32(b, CInt(s(0) * 0.5104)) : U32(b, s(3))
            Next
        End If
        For i = 0 To WELSAVO_OTDR_File.AccumulatorSize - 1
            U16(b, SampleAt(i, spliceLoss))
        Next
        If trailer = 1 Then
            U16(b, &HF001) : U16(b, 1475)
        ElseIf trailer = 2 Then
            U16(b, &HF002) : U16(b, 1475) : U32(b, SamplePoints) : U16(b, 500)
        End If
        b.AddRange(New Byte(WELSAVO_OTDR_File.UploadSizeInBytes - b.Count - 1) {})
        Return b.ToArray()
    End Function

    ''' <summary>
    ''' Raw level in thousandths of a dB, falling 0.1 per point. The connector's and the end's
    ''' reflections start one point after their events, so a span ends on the fibre's level.
    ''' </summary>
    Private Shared Function SampleAt(i As Integer, spliceLoss As Integer) As Integer
        If i >= SamplePoints Then Return 1
        If i >= 6010 Then Return 2000
        Dim level = 30000 - i \ 10
        If i >= 2000 Then level -= spliceLoss
        If i >= 4000 Then level -= 500
        If (i > 4000 And i < 4007) Or i > 6000 Then level += 3000
        Return level
    End Function

    ''' <summary>
    ''' A 1056-byte power-meter upload with the 62-byte record at magicOffset: -12.34 dBm and
    ''' -9.24 dB at 1550 nm, relative mode, threshold -10.00 enabled, passed.
    ''' </summary>
    Public Shared Function PmUpload(Optional magicOffset As Integer = 0) As Byte()
        Dim b As New List(Of Byte)(New Byte(magicOffset - 1) {})
        Text(b, WELSAVO_PM_File.MagicString, 16)
        Text(b, "Patch 7", 17)
        U32(b, 1001) : U32(b, 2002)
        For Each v In {24, 5, 6, 7, 8, 1550, -1234, -924}
            U16(b, v)
        Next
        b.Add(1)
        U16(b, -1000)
        b.Add(1) : b.Add(1)
        b.AddRange(New Byte(WELSAVO_PM_File.UploadSizeInBytes - b.Count - 1) {})
        Return b.ToArray()
    End Function

    ''' <summary>
    ''' Writes otdr_upload.tar (1550 nm, 0.3 dB splice), otdr_1310.tar (1310 nm, 0.05 dB splice) and
    ''' pm_upload.bin into folder.
    ''' </summary>
    Public Shared Sub WriteSamples(folder As String)
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(Path.Combine(folder, "otdr_upload.tar"), OtdrUpload())
        File.WriteAllBytes(Path.Combine(folder, "otdr_1310.tar"), OtdrUpload(frequency:=22885, spliceLoss:=50))
        File.WriteAllBytes(Path.Combine(folder, "pm_upload.bin"), PmUpload())
    End Sub

    ''' <summary>A new empty folder under the temporary folder.</summary>
    Public Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "ixlatra-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Converts an OTDR upload through the library into folder\name and returns its path.</summary>
    Public Shared Function WriteSor(folder As String, name As String, upload As Byte()) As String
        Dim file As New WELSAVO_OTDR_File
        Assert.True(file.Parse(upload))
        Directory.CreateDirectory(folder)
        Dim p = Path.Combine(folder, name)
        file.SaveAsTelcordiaFile(p)
        Return p
    End Function

    Private Shared Sub U16(b As List(Of Byte), v As Integer)
        b.Add(CByte((v >> 8) And &HFF)) : b.Add(CByte(v And &HFF))
    End Sub

    Private Shared Sub U32(b As List(Of Byte), v As Integer)
        U16(b, v >> 16) : U16(b, v)
    End Sub

    ''' <summary>ASCII, NUL-padded to width.</summary>
    Private Shared Sub Text(b As List(Of Byte), s As String, width As Integer)
        Dim bytes(width - 1) As Byte
        Encoding.ASCII.GetBytes(s, 0, s.Length, bytes, 0)
        b.AddRange(bytes)
    End Sub

End Class
