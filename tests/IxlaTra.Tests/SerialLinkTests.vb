Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' The serial link as FindCommands and its handlers take it: frames are put into the form's
''' SerialPortData buffer as GetNewBytes would, and FindCommands is called.
''' </summary>
Public Class SerialLinkTests

    Private ReadOnly Form As New frmMain()
    Private ReadOnly Data As MySerialPortWrapper
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Dim handle = Form.Handle
        Data = GetType(frmMain).GetField("SerialPortData", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
        Directory.CreateDirectory(Folder)
        Dim settings As Configuration.ApplicationSettingsBase = GetType(frmMain).Assembly.GetType("IxlaTra.My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings("FileDirectory") = Folder
    End Sub

    ''' <summary>Marker, name length, name, four length bytes high first, file bytes.</summary>
    Private Shared Function Frame(marker As String, name As String, lengthField As Integer, body As Byte()) As Byte()
        Dim bytes As New List(Of Byte)(Encoding.ASCII.GetBytes(marker))
        bytes.Add(CByte(name.Length))
        bytes.AddRange(Encoding.ASCII.GetBytes(name))
        bytes.AddRange({CByte(lengthField >> 24), CByte((lengthField >> 16) And 255), CByte((lengthField >> 8) And 255), CByte(lengthField And 255)})
        bytes.AddRange(body)
        Return bytes.ToArray()
    End Function

    <Fact>
    Public Sub PushedSorIsSavedIntoTheWorkingFolder()
        Dim body As Byte() = {1, 2, 3, 4, 5}
        Data.Add(Frame("7000A_SOR", "T1", body.Length + 41, body))
        Form.FindCommands()
        Assert.Equal(body, File.ReadAllBytes(Path.Combine(Folder, "T1.sor")))
        Assert.Equal(0, Data.GetWriteIndex())
    End Sub

    <Fact>
    Public Sub PushedLtsIsSavedIntoTheWorkingFolder()
        Dim body As Byte() = {9, 8, 7}
        Data.Add(Frame("7000A_LTS", "L1", body.Length, body))
        Form.FindCommands()
        Assert.Equal(body, File.ReadAllBytes(Path.Combine(Folder, "L1.lts")))
        Assert.Equal(0, Data.GetWriteIndex())
    End Sub

    <Fact>
    Public Sub DataflashDumpFrameIsWrittenToTheDebugFile()
        Dim body As Byte() = {&HA, &HB, &HC}
        frmDebug.FilePath = Path.Combine(Folder, "flash.bin")
        Dim bytes As New List(Of Byte)(Encoding.ASCII.GetBytes("Debug_DumpDataflash"))
        bytes.AddRange({0, 0, 0, CByte(body.Length)})
        bytes.AddRange(body)
        Data.Add(bytes.ToArray())
        Form.FindCommands()
        Assert.Equal(body, File.ReadAllBytes(frmDebug.FilePath))
    End Sub

    <Fact>
    Public Sub FrameIsTakenOnlyOnceItsMarkerIsWhole()
        Dim frameBytes = Frame("7000A_SOR", "T2", 2 + 41, {6, 7})
        Data.Add(frameBytes.Take(7).ToArray())
        Form.FindCommands()
        Assert.False(File.Exists(Path.Combine(Folder, "T2.sor")))
        Assert.Equal(7, Data.GetWriteIndex())

        Data.Add(frameBytes.Skip(7).ToArray())
        Form.FindCommands()
        Assert.Equal(New Byte() {6, 7}, File.ReadAllBytes(Path.Combine(Folder, "T2.sor")))
    End Sub

    <Fact>
    Public Sub AdvertisedBaudByteGivesTheLinkSpeed()
        Assert.Equal(115741, Form.BRRToBaudRate(107))
        Assert.Equal(500000, Form.BRRToBaudRate(24))
    End Sub

    <Fact>
    Public Sub IdentifiedVersionReadsAsItsDecimalParts()
        ' "M", id, &H12, &H34 is stored as &H1234 + &H100000; &H7FFF (at or above &H4240) as + &HF0000.
        Assert.Equal("1.5.32.36", Form.instrumentVersionNumberToString(&H1234 + &H100000))
        Assert.Equal("1.1.58.7", Form.instrumentVersionNumberToString(&H7FFF + &HF0000))
    End Sub

End Class
