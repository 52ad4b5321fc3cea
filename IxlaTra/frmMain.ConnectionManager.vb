Option Explicit On

Imports MyToolbox
Imports System.IO
Imports System.Threading
Imports System.Drawing.Printing
Imports Ionic.Zip
Imports System.IO.Ports

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs forever, with no exit path. While connected it polls for incoming bytes every 100 ms.
    ''' Otherwise each pass works through a series of steps: watch for a newly added COM port, probe
    ''' it at several baud rates, parse a greeting, do an id handshake, then rotate to the next
    ''' port. Every branch ends in a sleep or Continue Do. Tooltip updates go through Invoke so they
    ''' run on the form's UI thread.
    ''' </summary>
    Public Sub ConnectionManager()

        Do

            ' GetNewBytes(True) both collects data and runs FindCommands, so downloads start from
            ' here once an instrument is connected.
            If Connection.Connected = True Then
                GetNewBytes(True)
                Thread.Sleep(100)

            Else
                ' The port is created lazily and again after GetNewBytes or Disconnect set it to
                ' Nothing. The large read buffer lets data pile up between 100 ms polls without
                ' loss.
                If SerialPort1 Is Nothing Then
                    SerialPort1 = New SerialPort(Connection.PortName, Connection.BaudRate)
                    SerialPort1.ReadBufferSize = 10000000
                End If

                ' The VB upper bound is inclusive, so this holds 65001 bytes; the greeting and
                ' handshake reads below copy all pending bytes into it.
                Dim ComBytes(65000) As Byte
                Dim NumberOfBytes As Integer
                ' Only id(0) is ever sent, as a single-byte write.
                Dim id(1) As Byte

                Dim ComPortNames() As String = SerialPort.GetPortNames

                ' With no ports present, the saved list is emptied. When one port later appears,
                ' its count of 1 equals 0 + 1 and triggers the new-port branch below.
                If ComPortNames.Length = 0 Then
                    Array.Resize(PortNamesListSave, 0)

                    Thread.Sleep(500)
                    Continue Do
                End If

                ' This runs only before any port name is known. It opens the first enumerated
                ' port; failures are ignored and the pass restarts after 500 ms.
                If Connection.PortName Is Nothing Then
                    If SerialPort.GetPortNames.Length = 0 Then
                        Thread.Sleep(1000)
                        Continue Do

                    Else
                        Try
                            Connection.PortName = SerialPort.GetPortNames()(0)

                            SerialPort1.Open()
                            SafeBaseStream = SerialPort1.BaseStream

                        Catch

                        End Try
                        Thread.Sleep(500)
                        Continue Do
                    End If
                End If

                Try
                    ' Exactly one more port than last time is treated as a newly plugged device.
                    ' For example, saved {COM1,COM3} against now {COM1,COM2,COM3} sorts and stops
                    ' at i=1 (COM2≠COM3), picking COM2. Saved {COM1,COM3} against {COM1,COM3,COM4}
                    ' reaches the last index and picks COM4.
                    If ComPortNames.Length = PortNamesListSave.Length + 1 Then

                        ' SerialPort refuses a PortName change while open, so it is closed first.
                        SerialPort1.Close()

                        Array.Sort(ComPortNames)
                        Array.Sort(PortNamesListSave)

                        ' The last-index test stops before PortNamesListSave(i) is read, because
                        ' that array is one element shorter.
                        For i As Integer = 0 To ComPortNames.Length - 1
                            If i = ComPortNames.Length - 1 Then
                                SerialPort1.PortName = ComPortNames(i)
                                Connection.PortName = ComPortNames(i)
                                Exit For
                            ElseIf String.Compare(ComPortNames(i), PortNamesListSave(i)) <> 0 Then

                                SerialPort1.PortName = ComPortNames(i)
                                Connection.PortName = ComPortNames(i)
                                Exit For
                            End If
                        Next

                        TSB_ConnectionStatus.Image = My.Resources.Connect_Pending
                        TSB_ConnectionStatus.Text = My.Resources.str_Connected
                        TSB_ConnectionStatus.ToolTipText = My.Resources.str_Connection_pending_authentication
                        Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 141, TSB_ConnectionStatus.Bounds.Y + 27)

                        ' Probe ladder: first wait up to 300 ms for an unprompted 4-byte greeting.
                        ' If nothing at all arrives, send byte 4 and wait again, then repeat at
                        ' each higher rate. The last rate writes without waiting.
                        SerialPort1.BaudRate = 115600
                        SerialPort1.Open()
                        SafeBaseStream = SerialPort1.BaseStream

                        Dim Timeout As Date = Now.AddMilliseconds(300)

                        ' This busy-wait spins without sleeping and ends early once 4 bytes are
                        ' pending.
                        While Timeout > Now
                            If SerialPort1.BytesToRead >= 4 Then
                                Exit While
                            End If
                        End While

                        ' Only a completely silent port moves to the next rate; 1 to 3 received
                        ' bytes stop the ladder.
                        If SerialPort1.BytesToRead = 0 Then
                            SerialPort1.Write(New Byte() {4}, 0, 1)

                            Timeout = Now.AddMilliseconds(300)

                            While Timeout > Now
                                If SerialPort1.BytesToRead >= 4 Then
                                    Exit While
                                End If
                            End While

                            If SerialPort1.BytesToRead = 0 Then
                                SerialPort1.BaudRate = 231200
                                SerialPort1.Write(New Byte() {4}, 0, 1)

                                Timeout = Now.AddMilliseconds(300)

                                While Timeout > Now
                                    If SerialPort1.BytesToRead >= 4 Then
                                        Exit While
                                    End If
                                End While

                                If SerialPort1.BytesToRead = 0 Then
                                    SerialPort1.BaudRate = 462962
                                    SerialPort1.Write(New Byte() {4}, 0, 1)

                                    Timeout = Now.AddMilliseconds(300)

                                    While Timeout > Now
                                        If SerialPort1.BytesToRead >= 4 Then
                                            Exit While
                                        End If
                                    End While

                                    If SerialPort1.BytesToRead = 0 Then
                                        SerialPort1.BaudRate = 924800
                                        SerialPort1.Write(New Byte() {4}, 0, 1)
                                    End If
                                End If
                            End If
                        End If

                        ' The rate is restored before the greeting parse; an exception anywhere
                        ' above also lands there, where an unopened port is simply skipped.
                        SerialPort1.BaudRate = 115600
                    End If

                Catch

                End Try

                ' Id_i receives the instrument id byte from the handshake reply and selects the
                ' model name.
                Dim Id_i As Integer

                Try
                    ' This parse runs on every unconnected pass while the port is open, including
                    ' a port reopened at the end of the previous pass.
                    If SerialPort1.IsOpen Then
                        If SerialPort1.BytesToRead >= 4 Then

                            ' Zero marks "no greeting found". A greeting is "TTI" or "TLS"
                            ' followed by one byte, which BRRToBaudRate turns into the rate.
                            Connection.BaudRate = 0
                            NumberOfBytes = SerialPort1.BytesToRead   'Read input buffer
                            SerialPort1.Read(ComBytes, 0, NumberOfBytes)

                            ' Stopping at NumberOfBytes - 4 keeps i + 3 in range; with 5 bytes, i
                            ' runs 0..1 and the highest index read is 4.
                            For i As Integer = 0 To NumberOfBytes - 4
                                If ComBytes(i) = Asc("T"c) And ComBytes(i + 1) = Asc("T"c) And ComBytes(i + 2) = Asc("I"c) Then
                                    Connection.BaudRate = BRRToBaudRate(ComBytes(i + 3))
                                    Exit For
                                ElseIf ComBytes(i) = Asc("T"c) And ComBytes(i + 1) = Asc("L"c) And ComBytes(i + 2) = Asc("S"c) Then
                                    Connection.BaudRate = BRRToBaudRate(ComBytes(i + 3))
                                    Exit For
                                End If
                            Next

                            If Connection.BaudRate > 0 Then
                                Dim Valid As Boolean = False
                                id(0) = &HCB

                                ' The port is reopened at the greeting's rate and sent &HCB. The
                                ' reply is collected after a fixed 500 ms.
                                SerialPort1.Close()
                                SerialPort1.BaudRate = Connection.BaudRate

                                Dim Timeout As Date = Now.AddMilliseconds(500)

                                SerialPort1.Open()
                                SafeBaseStream = SerialPort1.BaseStream
                                SerialPort1.Write(id, 0, 1)

                                ' This empty loop is a busy-wait until the 500 ms deadline.
                                Do
                                Loop While Timeout > Now

                                NumberOfBytes = SerialPort1.BytesToRead

                                ' Too short a reply restarts the outer loop with the port still
                                ' open at the instrument's rate.
                                If NumberOfBytes < 4 Then
                                    Thread.Sleep(250)
                                    Continue Do
                                End If

                                SerialPort1.Read(ComBytes, 0, NumberOfBytes)
                                SerialPort1.Close()

                                For i As Integer = 0 To NumberOfBytes - 4
                                    If ComBytes(i) = 77 Then
                                        Valid = True
                                        Id_i = ComBytes(i + 1)
                                        Connection.InstrumentVersion = ComBytes(i + 2)
                                        Connection.InstrumentVersion <<= 8
                                        Connection.InstrumentVersion = Connection.InstrumentVersion Or ComBytes(i + 3)

                                        If Connection.InstrumentVersion < &H4240 Then
                                            Connection.InstrumentVersion += &H100000
                                        Else
                                            Connection.InstrumentVersion += &HF0000
                                        End If

                                        Exit For
                                    End If
                                Next

                                ' Without a marker the connection is not made; the port was
                                ' already closed above.
                                If Not Valid Then
                                    Thread.Sleep(500)
                                    Continue Do
                                End If

                                ' &HF3 is sent through a brief open and close. The port stays
                                ' closed, so the first GetNewBytes call after connecting reopens
                                ' it.
                                SerialPort1.Open()
                                SerialPort1.Write(New Byte() {&HF3}, 0, 1)
                                SerialPort1.Close()

                                ' The id byte maps to a model string; ids not listed fall to the
                                ' final Else.
                                If Id_i = 0 And Connection.InstrumentVersion < 2000 Then
                                    Connection.InstrumentModel = ModelName_0 'WELSAVO OVX
                                ElseIf Id_i = 0 Then
                                    Connection.InstrumentModel = ModelName_0a 'WELSAVO OVX-E
                                ElseIf Id_i = 1 Then
                                    Connection.InstrumentModel = "WELSAVO OVP (OTDR)"
                                ElseIf Id_i = 2 Then
                                    Connection.InstrumentModel = ModelName_2 'TLS
                                ElseIf Id_i = 3 Then
                                    Connection.InstrumentModel = "TBD"
                                ElseIf Id_i = 4 Then
                                    Connection.InstrumentModel = "TBD"
                                ElseIf Id_i = 10 Then
                                    Connection.InstrumentModel = "TBD"
                                ElseIf Id_i = 11 Then
                                    Connection.InstrumentModel = "WELSAVO OVP (OTDR)"
                                ElseIf Id_i = 12 Then
                                    Connection.InstrumentModel = "WELSAVO OVR Bobcat II (OTDR)"
                                ElseIf Id_i = 13 Then
                                    Connection.InstrumentModel = ModelName_13 ' OSA 'WELSAVO OSR-80 (OSA)
                                ElseIf Id_i = 14 Then
                                    Connection.InstrumentModel = "WELSAVO OVR Bobcat II (OTDR)"
                                ElseIf Id_i = 20 Then
                                    Connection.InstrumentModel = "TBD"
                                ElseIf Id_i = 25 Then
                                    Connection.InstrumentModel = ModelName_25 'WELSAVO OV4
                                Else
                                    Connection.InstrumentModel = "TBD"
                                End If

                                ' Setting Connected switches the next pass to the polling branch
                                ' at the top of the loop.
                                Connection.Connected = True
                                MenuBar_Update()

                                TSB_ConnectionStatus.Image = My.Resources.Connected

                                TSB_Connect.ToolTipText = My.Resources.str_Start_VI & " " & Connection.InstrumentModel

                                MainToolStrip.Refresh()

                                TSB_ConnectionStatus.Text = My.Resources.str_Connected
                                ' The version integer is formatted by
                                ' instrumentVersionNumberToString.
                                TSB_ConnectionStatus.ToolTipText = My.Resources.str_Connected_to_Instrument & vbCrLf & "v" & instrumentVersionNumberToString(Connection.InstrumentVersion)
                                Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 139, TSB_ConnectionStatus.Bounds.Y + 27)
                                Thread.Sleep(500)
                                ' Continue Do skips the port rotation, so the connected port is
                                ' kept.
                                Continue Do
                            Else
                                ' There were 4 or more bytes but no greeting, so the stored rate
                                ' returns to the default.
                                Connection.BaudRate = 115200    'Default COM speed
                            End If

                        ElseIf TSB_ConnectionStatus.Text = My.Resources.str_Connected Then
                            ' Fewer than 4 bytes while the status still reads connected: the UI is
                            ' flipped to disconnected and ScopeConnectionCheckTimer is re-enabled.
                            TSB_ConnectionStatus.Image = My.Resources.Disconnected
                            TSB_ConnectionStatus.Text = My.Resources.str_Disconnected
                            TSB_ConnectionStatus.ToolTipText = My.Resources.str_Connection_Failed

                            ScopeConnectionCheckTimer.Enabled = True
                            Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 141, TSB_ConnectionStatus.Bounds.Y + 27)
                        End If

                        If SerialPort1.IsOpen Then
                            SerialPort1.Close()
                        End If
                    End If

                Catch

                End Try

                ' Round-robin through the current ports. With 3 ports, index 2 becomes 3 and wraps
                ' to 0. A shrunken port list also resets the index via this check.
                PortNameIndexSave += 1

                If PortNameIndexSave > (ComPortNames.Length - 1) Then
                    PortNameIndexSave = 0
                End If

                Connection.PortName = ComPortNames(PortNameIndexSave)

                Try
                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()
                    End If

                    SerialPort1.PortName = Connection.PortName
                    SerialPort1.BaudRate = 115200    'Default COM speed
                    SerialPort1.Open()
                    SafeBaseStream = SerialPort1.BaseStream
                    Array.Clear(PortNamesListSave, 0, PortNamesListSave.Length)
                    Array.Resize(PortNamesListSave, ComPortNames.Length)
                    ComPortNames.CopyTo(PortNamesListSave, 0)

                Catch

                End Try

                Thread.Sleep(1000)
            End If
        Loop
    End Sub

    Public Function instrumentVersionNumberToString(ByVal v As Integer) As String
        Dim M As Integer = CInt(v \ 1000000)
        v -= M * 1000000

        Dim mm As Integer = CInt(v \ 10000)
        v -= mm * 10000

        Dim bb As Integer = CInt(v \ 100)
        v -= bb * 100

        Dim bbb As Integer = v
        Return M.ToString & "." & mm.ToString & "." & bb.ToString & "." & bbb.ToString
    End Function

    ''' <summary>
    ''' Appends whatever bytes are pending to SerialPortData as one chunk and optionally scans it
    ''' for commands. Download loops pass False so FindCommands is not re-entered mid-download. Any
    ''' exception tears down the port and marks the instrument disconnected.
    ''' </summary>
    Public Sub GetNewBytes(Optional SearchCommands As Boolean = True)

        If SerialPort1 Is Nothing = False Then

            Try
                If SerialPort1.IsOpen = False Then
                    SerialPort1.Open()
                    SafeBaseStream = SerialPort1.BaseStream
                    ' A closed port is only opened here; its data is read on the next call.
                    Exit Sub
                End If

                Dim NumberOfBytes = SerialPort1.BytesToRead  'Read input buffer
                If NumberOfBytes = 0 Then Exit Sub
                ' The array is sized exactly to the pending count.
                Dim ComBytes(NumberOfBytes - 1) As Byte
                SerialPort1.Read(ComBytes, 0, NumberOfBytes)

                SerialPortData.Add(ComBytes)

                If SearchCommands = True Then FindCommands()

            Catch
                ' This is the same teardown as Disconnect. With SerialPort1 set to Nothing and
                ' Connected False, ConnectionManager recreates the port on its next pass, and
                ' download waits throw IOException.
                If SerialPort1 Is Nothing = False Then
                    If SerialPort1.IsOpen Then   'If port was open and disconnect from instrument, then dispose the port
                        SerialPort1.Close()
                    Else
                        GC.SuppressFinalize(SafeBaseStream)
                    End If
                    SerialPort1 = Nothing
                    SafeBaseStream = Nothing
                End If

                TSB_ConnectionStatus.Image = My.Resources.Disconnected
                TSB_ConnectionStatus.Text = My.Resources.str_Disconnected
                TSB_ConnectionStatus.ToolTipText = My.Resources.str_Disconnected & vbCr & My.Resources.str_Click_to_manually_connect

                ScopeConnectionCheckTimer.Enabled = True
                Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 95, TSB_ConnectionStatus.Bounds.Y + 27)

                Connection.Connected = False
                MenuBar_Update()
                TSB_Connect.ToolTipText = My.Resources.str_Start_VI__Instrument_not_connected
            End Try
        ElseIf SearchCommands = False Then
            ' The downloads wait in a loop on this call, so a port lost on the way ends the download.
            Throw New IOException(My.Resources.str_Disconnected)
        End If
    End Sub

    ''' <summary>
    ''' Scans the accumulated buffer for tags in a fixed priority order. The first match trims the
    ''' buffer and hands off to a download routine, which pulls further bytes itself. Every Exit Sub
    ''' is paired with EndCriticalRegion, and any new early return must do the same.
    ''' </summary>
    Public Sub FindCommands()
        Thread.BeginCriticalRegion()

        Dim index As Integer = -1

        ' No trim happens here because DownloadGeneralFile clears the buffer itself.
        index = SerialPortData.IndexOf("GENERAL_FILE_UPLOAD")

        If index > -1 Then
            DownloadGeneralFile()
            Thread.EndCriticalRegion()
            Exit Sub
        End If

        index = SerialPortData.IndexOf("5000A_LTS")

        If index > -1 Then

            ' The offset added is one less than the tag's length, the same pairing seen after the
            ' 4-byte length header with Remove(0, 3).
            SerialPortData.Remove(0, index + 8)
            Download5000ALTSFile()
            Thread.EndCriticalRegion()
            Exit Sub
        End If

        index = SerialPortData.IndexOf("5100A_SCP")

        If index > -1 Then
            SerialPortData.Remove(0, index + 8)
            Download5100SCPFile()
            Thread.EndCriticalRegion()
            Exit Sub
        End If

        ' All indexes are computed up front, but the If chain below checks them in its own order:
        ' LTS, SCP, PJT, SOR, then 8100, then 7800.
        Dim Index_7000A_SOR As Integer = SerialPortData.IndexOf("7000A_SOR")
        Dim Index_7000A_PJT As Integer = SerialPortData.IndexOf("7000A_PJT")
        Dim Index_7000A_LTS As Integer = SerialPortData.IndexOf("7000A_LTS")
        Dim Index_7000A_SCP As Integer = SerialPortData.IndexOf("7000A_SCP")
        Dim Index_8100_OSA As Integer = SerialPortData.IndexOf("TTI 8100 OSA")
        Dim Index_8100_SCP As Integer = SerialPortData.IndexOf("8100 SCP")

        Dim Index_8100_CWDM_OSA As Integer = SerialPortData.IndexOf("TTI 8100CWDM")

        Dim Index_7800_OSA As Integer = SerialPortData.IndexOf("7800_OSA")
        Dim Index_7800_SCP As Integer = SerialPortData.IndexOf("7800_SCP")
        Dim Index_Debug_DumpDataflash As Integer = SerialPortData.IndexOf("Debug_DumpDataflash")

        If Index_7000A_LTS > -1 Then
            SerialPortData.Remove(0, Index_7000A_LTS + 8)
            Download7000ALTSFile()
            Thread.EndCriticalRegion()
            Exit Sub

        ElseIf Index_7000A_SCP > -1 Then
            SerialPortData.Remove(0, Index_7000A_SCP + 8)
            Download7000ASCPFile()
            Thread.EndCriticalRegion()
            Exit Sub

        ElseIf Index_7000A_PJT > -1 Then
            SerialPortData.Remove(0, Index_7000A_PJT + 8)
            Download7000APJTFile()
            Thread.EndCriticalRegion()
            Exit Sub

        ElseIf Index_7000A_SOR > -1 Then
            SerialPortData.Remove(0, Index_7000A_SOR + 8)
            Download7000ASORFile()
            Thread.EndCriticalRegion()
            Exit Sub

        ElseIf Index_8100_OSA > -1 Or Index_8100_CWDM_OSA > -1 Then
            ' A tag at index 0 has nothing before it, so nothing is removed. The minus-one offset
            ' stops short of the tag, unlike the +8 cases.
            If Index_8100_OSA > 0 Then
                SerialPortData.Remove(0, Index_8100_OSA - 1)
            ElseIf Index_8100_CWDM_OSA > 0 Then
                SerialPortData.Remove(0, Index_8100_CWDM_OSA - 1)
            End If
            Download8100OSAFile()
            Thread.EndCriticalRegion()
            Exit Sub

        ElseIf Index_7800_OSA > -1 Then
            SerialPortData.Remove(0, Index_7800_OSA + 8)
            ' The 7800 branches do not exit, so the generic tag search below still runs
            ' afterwards.
            Download7800OSAFiles()

        ElseIf Index_7800_SCP > -1 Then
            SerialPortData.Remove(0, Index_7800_SCP + 8)
            Download7800ScopeFiles()
        End If

        ' The generic tags are searched only after the specific ones fail, because short tags like
        ' "SCP" and "LTS" also occur inside the longer tags.
        Dim Index_Trace As Integer = SerialPortData.IndexOf("TRACE")

        Dim Index_Start As Integer = SerialPortData.IndexOf("START")
        Dim Index_SCP As Integer = SerialPortData.IndexOf("SCP")
        Dim Index_Scope As Integer = SerialPortData.IndexOf("SCOPE")
        Dim Index_LTS As Integer = SerialPortData.IndexOf("LTS")
        Dim Index_Copy As Integer = SerialPortData.IndexOf("COPY")       'Optical Spectrum Analyzer

        ' "START" wins over everything; any "TRACE" present blocks the COPY, SCP, SCOPE and LTS
        ' branches.
        If Index_Start > -1 Then
            SerialPortData.Remove(0, Index_Start - 1)
            DownloadTraceFiles(0)
        ElseIf Index_Trace <= -1 Then
            If Index_Copy > -1 Then
                SerialPortData.Remove(0, Index_Copy + 3)
                If Connection.InstrumentModel = "CWDM (OSA)" Then
                    DownloadCWDMFiles()
                Else
                    DownloadOSAFiles()
                End If

            ElseIf Index_SCP > -1 Then
                SerialPortData.Remove(0, Index_SCP - 1)
                DownloadScopeFiles(0)

            ElseIf Index_Scope > -1 Then
                SerialPortData.Remove(0, Index_Scope - 1)
                DownloadScope2Files(0)

            ElseIf Index_LTS > -1 Then
                SerialPortData.Remove(0, Index_LTS - 1)
                LTS_Download()
            Else
                ' When no tag is found, the buffer is cleared once its write index passes
                ' 1,000,000, which bounds its growth.
                If SerialPortData.GetWriteIndex > 1000000 Then
                    SerialPortData.Clear()
                End If
            End If
        End If

        ' Four-byte header patterns are tried in turn. A result of 0 or -1 moves on to the next
        ' pattern, so a hit at the very start is only kept if it comes from the last pattern.
        index = SerialPortData.IndexOf(New Byte() {&H0, &H0, &H31, &H80})

        If index <= 0 Then
            index = SerialPortData.IndexOf(New Byte() {&H0, &H0, &H46, &H20})
        End If

        If index <= 0 Then
            index = SerialPortData.IndexOf(New Byte() {&H0, &H0, &H84, &H0})
        End If

        If index <= 0 Then
            index = SerialPortData.IndexOf(New Byte() {&H0, &H0, &HFF, &HC0})
        End If

        If index <= 0 Then
            index = SerialPortData.IndexOf(New Byte() {&H0, &H3, &HB0, &HA0})
        End If

        If index > -1 Then
            ' The two bytes before the pattern form a big-endian length. 01 F4 gives 500 and is
            ' accepted; 01 F5 gives 501 and is treated as a false match, which is dropped along
            ' with the pattern.
            Dim Length As Integer = (CInt(SerialPortData.Buffer(index - 2)) << 8) Or SerialPortData.Buffer(index - 1)

            If Length > 500 Then
                SerialPortData.Remove(0, index + 3)
            Else
                ' By the same Remove pairing, this keeps the two length bytes before the pattern.
                If index >= 3 Then
                    SerialPortData.Remove(0, index - 3)
                End If
                DownloadOVXATraceFiles()
            End If
            Thread.EndCriticalRegion()
            Exit Sub
        End If

        ' The dataflash dump is only reached when no binary header matched.
        If Index_Debug_DumpDataflash > -1 Then
            SerialPortData.Remove(0, Index_Debug_DumpDataflash + 18)
            Debug_ReceiveDataflashDump()
        End If

        Thread.EndCriticalRegion()
    End Sub

    ''' <summary>
    ''' Receives a 4-byte big-endian length followed by that many bytes and writes them to
    ''' frmDebug.FilePath.
    ''' </summary>
    Public Sub Debug_ReceiveDataflashDump()
        Dim FilePath = frmDebug.FilePath
        Dim Address1 As UInteger
        Dim Address2 As UInteger

        ' A parse failure leaves the address at 0.
        Try
            Address1 = UInteger.Parse(frmDebug.AddressFrom)
        Catch ex As Exception

        End Try

        Try
            Address2 = UInteger.Parse(frmDebug.AddressTo)
        Catch ex As Exception

        End Try

        ' There is no timeout: the loop waits until data arrives or GetNewBytes(False) throws
        ' because the port is gone. DoEvents keeps the UI pumping meanwhile.
        While SerialPortData.GetWriteIndex < 4
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        ' Big-endian: 00 00 01 00 gives 256.
        Dim Length As Integer = SerialPortData.Read(0)
        Length <<= 8
        Length = Length Or SerialPortData.Read(1)
        Length <<= 8
        Length = Length Or SerialPortData.Read(2)
        Length <<= 8
        Length = Length Or SerialPortData.Read(3)

        ' This drops the 4 length bytes, so the payload starts at index 0.
        SerialPortData.Remove(0, 3)

        Dim Data(Length - 1) As Byte

        While SerialPortData.GetWriteIndex < Length
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        For pointCount As Integer = 0 To Length - 1
            Data(pointCount) = SerialPortData.Read(pointCount)
        Next

        SerialPortData.Remove(0, Length - 1)

        Try
            ' Write failures are reported in a message box rather than thrown.
            File.WriteAllBytes(FilePath, Data)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Closes and forgets the port, resets status UI and state, and can show a blocking unplug
    ''' warning.
    ''' </summary>
    Public Sub Disconnect(ByVal showMessage As Boolean)
        If SerialPort1 Is Nothing = False Then
            If SerialPort1.IsOpen Then
                SerialPort1.Close()
            Else
                GC.SuppressFinalize(SafeBaseStream)
            End If
            SerialPort1 = Nothing
            SafeBaseStream = Nothing
        End If

        TSB_ConnectionStatus.Image = My.Resources.Disconnected
        TSB_ConnectionStatus.Text = My.Resources.str_Disconnected
        TSB_ConnectionStatus.ToolTipText = My.Resources.str_Disconnected & vbCr & My.Resources.str_Click_to_manually_connect

        ScopeConnectionCheckTimer.Enabled = True
        Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 95, TSB_ConnectionStatus.Bounds.Y + 27)

        ' With Connected False, the manager's next pass goes back to scanning and recreates
        ' SerialPort1.
        Connection.Connected = False
        MenuBar_Update()

        If showMessage = True Then
            If ConnectionManagerThread Is Nothing = False Then
                ' The manager thread is suspended so it does not probe ports while the warning is
                ' up; it resumes after OK.
                ConnectionManagerThread.Suspend()
            End If
            MessageBox.Show(My.Resources.str_Please_disconnect_the_USB_cable_from_the_instrument_BEFORE_selecting_OK,
                            My.Resources.str_Disconnect_From_Instrument, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            If ConnectionManagerThread Is Nothing = False Then
                ConnectionManagerThread.Resume()
            End If
        End If
    End Sub

    Public Sub TSB_ConnectionStatus_Click(sender As Object, e As EventArgs) Handles TSB_ConnectionStatus.Click
        ' A click only acts while connected.
        If Connection.Connected = True Then
            Disconnect(True)
        End If
    End Sub

    ''' <summary>
    ''' Clears the buffer, reads a 4-byte big-endian length, clears again, waits for that many
    ''' bytes, and saves them to temp.txt.
    ''' </summary>
    Public Sub DownloadGeneralFile()
        Dim Data(1) As Byte
        Dim i As Integer, Length As Integer

        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), My.Resources.str_Downloading_file, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000)

        ' The tag and anything received with it are discarded, so the length header is expected at
        ' index 0.
        SerialPortData.Clear()

        While SerialPortData.GetWriteIndex < 4
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        Length = SerialPortData.Read(0)
        Length <<= 8
        Length = Length Or SerialPortData.Read(1)
        Length <<= 8
        Length = Length Or SerialPortData.Read(2)
        Length <<= 8
        Length = Length Or SerialPortData.Read(3)

        ' Clearing after the header makes the payload index from 0.
        SerialPortData.Clear()

        While SerialPortData.GetWriteIndex < Length
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        ' Data starts as 2 bytes and is resized to the announced length.
        Array.Resize(Data, Length)

        For i = 0 To Length - 1
            Data(i) = SerialPortData.Read(i)
        Next

        SerialPortData.Remove(0, Length - 1)

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        Try
            ' The fixed file name means each download overwrites the previous one.
            Dim filePath As String = My.Settings.FileDirectory & "\temp.txt"
            File.WriteAllBytes(filePath, Data)
            MessageBox.Show(My.Resources.str_File_saved_to & " " & filePath,
                            My.Resources.str_Complete, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
