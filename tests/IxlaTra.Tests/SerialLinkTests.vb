Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' The serial link as FindCommands and its handlers take it: frames are put into the form's
''' SerialPortData buffer as GetNewBytes would, and FindCommands is called; then the link's start
''' through ConnectionManager with the instrument stand-in on a pseudo-terminal.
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

    ''' <summary>
    ''' A frame cut short as the instrument goes away: the port's far end (socat's pseudo-terminal)
    ''' is gone, GetNewBytes drops the port, and the download waiting for the rest ends with an
    ''' IOException, which GetNewBytes(True) takes as a disconnect, instead of waiting for ever.
    ''' </summary>
    <Fact>
    Public Sub DownloadEndsWhenThePortIsLost()
        Dim port = Path.Combine(Folder, "port")
        Dim socat = Process.Start("socat", $"pty,raw,echo=0,link={port} pty,raw,echo=0,link={Path.Combine(Folder, "far")}")
        Dim until = Now.AddSeconds(5)
        Do Until File.Exists(port) Or Now > until
            Threading.Thread.Sleep(50)
        Loop
        Form.SerialPort1.PortName = port
        Form.GetNewBytes(False) ' opens the port
        Data.Add(Frame("7000A_SOR", "T3", 0, {}).Take(12).ToArray())
        socat.Kill()
        socat.WaitForExit()

        Dim download = Task.Run(Sub() Form.FindCommands())
        until = Now.AddSeconds(10)
        Do Until download.IsCompleted Or Now > until
            Windows.Forms.Application.DoEvents()
        Loop
        Assert.True(download.IsCompleted)
        Assert.IsType(Of IOException)(download.Exception.InnerException)
        Assert.Null(Form.SerialPort1)
    End Sub

    ''' <summary>
    ''' The link's start as the program joins it: AfterMainLoad_Handle notes the ports there are,
    ''' the instrument stand-in comes up on a new one (a pseudo-terminal pair from socat), and the
    ''' timer's tick starts ConnectionManager, which takes the advertised baud byte, sends the
    ''' identify request and reads the model and version into the connected state.
    ''' </summary>
    <Fact>
    Public Sub NewPortIsIdentifiedAtItsAdvertisedSpeedAndConnected()
        Dim form = Main
        form.AfterMainLoad_Handle(Nothing, EventArgs.Empty)
        Dim port = Enumerable.Range(20, 80).Select(Function(n) "/dev/ttyUSB" & n).First(Function(p) Not File.Exists(p))
        Dim far = Path.Combine(Folder, "instrument")
        Dim root = Path.Combine(Path.GetDirectoryName(GetType(SerialLinkTests).Assembly.Location), "..", "..", "..", "..", "..")
        Dim socat = Process.Start("socat", $"pty,raw,echo=0,link={port} pty,raw,echo=0,link={far}")
        Dim instrument As Process = Nothing
        Try
            Dim until = Now.AddSeconds(5)
            Do Until File.Exists(port) And File.Exists(far) Or Now > until
                Threading.Thread.Sleep(50)
            Loop
            instrument = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(root, "stubs", "Instrument", "bin", "Release", "net48", "Instrument.exe")}"" -port {far} -brr 107 -model 12 -version 4660") With {.UseShellExecute = False, .RedirectStandardOutput = True})

            form.ConnectionManagerTimerTick(Nothing, EventArgs.Empty)
            Dim state = Function() CType(GetType(frmMain).GetField("Connection", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ConnectionStruct)
            until = Now.AddSeconds(20)
            Do Until state().Connected Or Now > until
                Windows.Forms.Application.DoEvents()
            Loop

            Assert.True(state().Connected)
            Assert.Equal(port, state().PortName)
            Assert.Equal(115741, state().BaudRate)
            Assert.Equal("WELSAVO OVR Bobcat II (OTDR)", state().InstrumentModel)
            Assert.Equal(&H1234 + &H100000, state().InstrumentVersion)
            Assert.EndsWith("v1.5.32.36", form.TSB_ConnectionStatus.ToolTipText)
        Finally
            form.ConnectionManagerThread?.Abort()
            If instrument IsNot Nothing AndAlso Not instrument.HasExited Then instrument.Kill()
            If Not socat.HasExited Then socat.Kill()
            File.Delete(port) ' socat, killed, leaves its link behind.
        End Try
    End Sub

    <Fact>
    Public Sub IdentifiedVersionReadsAsItsDecimalParts()
        ' "M", id, &H12, &H34 is stored as &H1234 + &H100000; &H7FFF (at or above &H4240) as + &HF0000.
        Assert.Equal("1.5.32.36", Form.instrumentVersionNumberToString(&H1234 + &H100000))
        Assert.Equal("1.1.58.7", Form.instrumentVersionNumberToString(&H7FFF + &HF0000))
    End Sub

End Class
