Imports System.Text

''' <summary>
''' Each test hands Class_LTS_File raw bytes, either a binary file built by BinaryLts or ASCII text,
''' and checks which format it takes and what it reads.
''' </summary>
Public Class LtsFileTests

    ''' <summary>"7000_A_LTS", one byte, a big-endian version and four 7-byte filter records.</summary>
    Private Shared Function BinaryLts(ParamArray records As Integer()()) As Byte()
        Dim b As New List(Of Byte)(Encoding.ASCII.GetBytes("xx7000_A_LTS"))
        ' One zero byte follows the marker, then 0, 0, 0, 3, which the first test reads back as
        ' version 3.
        b.AddRange(New Byte() {0, 0, 0, 0, 3})
        For Each r In records
            For Each v In {r(0), r(1), r(2)}
                ' Each value is two bytes, high first, so -1234 is written as &HFB then &H2E.
                b.Add(CByte((v >> 8) And &HFF)) : b.Add(CByte(v And &HFF))
            Next
            b.Add(CByte(r(3)))
        Next
        Return b.ToArray()
    End Function

    <Fact>
    Public Sub BinaryLtsGivesSortedReadingsRelativeToTheReference()
        Dim f As New Class_LTS_File(BinaryLts({1550, -1234, -310, 1}, {1310, -800, -32768, 0}, {0, 0, 0, 0}, {0, 0, 0, 0}))
        Assert.True(f.valid)
        Assert.Equal(LTS_File_Format.Binary_7000A, f.format)
        Assert.Equal(3UI, f.version)
        ' The two real wavelengths come first in ascending order, and the all-zero records stay
        ' last.
        Assert.Equal({1310, 1550, 0, 0}, f.measurements.Select(Function(m) CInt(m.wavelength)))
        ' A reference of Int16.MinValue means none: relative equals absolute.
        Assert.Equal(-8.0, f.measurements(0).relative, 2)
        ' Values are hundredths: absolute -12.34 less reference -3.10 gives -9.24, and this
        ' record's flag byte was 1.
        Assert.Equal(-9.24, f.measurements(1).relative, 2)
        Assert.True(f.measurements(1).relativeFlag)
    End Sub

    <Fact>
    Public Sub FilesOfNeitherKindAreRefused()
        Dim noPattern As New Class_LTS_File(Encoding.ASCII.GetBytes("Wavelength,Absolute" & vbLf & "1550,-3"))
        Assert.False(noPattern.valid)
        Assert.Equal(LTS_File_Format.Unknown, noPattern.format)
        Assert.NotEmpty(noPattern.parseError)
        Dim noRows As New Class_LTS_File(Encoding.ASCII.GetBytes("Power Meter Test Report" & vbLf & "Wavelength (nm),Absolute" & vbLf & "n/a,-3"))
        Assert.False(noRows.valid)
        ' A binary file cut inside its records throws, and the LTS tab's Link button reports it.
        Dim cut = BinaryLts({1550, -1234, -310, 1}).Take(20).ToArray()
        ' Twenty bytes hold the marker and header (17 bytes) and only three bytes of the first
        ' record.
        Assert.ThrowsAny(Of ArgumentException)(Function() New Class_LTS_File(cut))
    End Sub

    <Fact>
    Public Sub PowerMeterCsvComputesTheReferenceWhenItIsMissing()
        Dim csv = "Power Meter Test Report" & vbCrLf & "Display Mode,Relative(dB)" & vbCrLf & "Result,Fail" & vbCrLf &
                  "Wavelength (nm),Absolute (dBm),Relative (dB)" & vbCrLf & vbCrLf & "1310 nm,-7.50 dBm,-4.25 dB" & vbCrLf & "1550,-1,-1"
        Dim f As New Class_LTS_File(Encoding.ASCII.GetBytes(csv))
        Assert.True(f.valid)
        Dim m = f.measurements(0)
        Assert.Equal(1310, CInt(m.wavelength))
        ' With no Reference column, the reference is absolute less relative: -7.50 - (-4.25) =
        ' -3.25; the "Result,Fail" line makes passed False.
        Assert.Equal(-3.25, m.reference, 2)
        Assert.True(m.relativeFlag)
        Assert.False(m.passed)
        Assert.Equal(0, CInt(f.measurements(1).wavelength))
    End Sub

End Class
