' Polls the instrument's serial port, finds "START" frames in the incoming bytes and saves each
' fixed-size trace block in them as a .TRC file in the folder from My.Settings.FileDirectory. A
' timer tick starts ConnectionManager on a low-priority background thread. The
' TestCurrentConnection methods read pending bytes and pass them on by one of two routes: the
' shared DataReceived buffer goes through ParseSerialInput to the parameterless DownloadFiles2,
' and a local buffer goes to the overload that takes a start index and count. An exception while
' polling closes SerialPort1, clears it and SafeBaseStream, and marks the status strip and
' Connection as disconnected. A separate path suspends the connection thread, reconfigures
' SerialPort1 for an LTS-1500, handshakes through SendCommand and writes 2000 records of three
' measurements to a tagged text file.
Imports System.Drawing.Printing
Imports System.Threading
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Imports Ionic.Zip
Imports ZedGraph
Imports Microsoft.Win32


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    'Connection variable


    Public Sub TestCurrentConnection2()
        ' The status strip is rewritten only when the state changes to connected; the tooltip is
        ' shown through Invoke at a point offset from the button's bounds.
        If TSB_ConnectionStatus.Text <> "Connected" Then
            'We weren't connected before, so now we are
            TSB_ConnectionStatus.Text = "Connected"
            TSB_ConnectionStatus.ToolTipText = "Connected to " & Connection.InstrumentModel & " v." & Connection.InstrumentVersion.ToString & vbNewLine & "on " & Connection.PortName & " at " & Connection.BaudRate.ToString & " bits/second"
            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 139, TSB_ConnectionStatus.Bounds.Y + 27)

            TSB_ConnectionStatus.Image = My.Resources.Connected

        End If

        ' An exception from opening, reading or anything thrown out of ParseSerialInput is handled
        ' by the Catch as a lost connection.
        Try
            If SerialPort1.IsOpen = False Then
                SerialPort1.Open()
                ' The base stream is kept so the Catch can suppress its finalizer when the port is
                ' found already closed.
                SafeBaseStream = SerialPort1.BaseStream
            End If

            ' Pending bytes are appended, not overwritten. With 3 bytes left over and 10 pending,
            ' DataReceived grows to 13 and the new bytes land at indexes 3 to 12, so a frame split
            ' across polls is joined.
            Dim NumBytesToRead = SerialPort1.BytesToRead
            If NumBytesToRead > 0 Then
                Dim TempIndex = DataReceived.Length
                Array.Resize(DataReceived, DataReceived.Length + NumBytesToRead)
                SerialPort1.Read(DataReceived, TempIndex, NumBytesToRead)
                ParseSerialInput()
            End If

        Catch
            'If we got here, there's a problem with the connection.

            If SerialPort1 IsNot Nothing Then
                If SerialPort1.IsOpen = True Then
                    SerialPort1.Close()
                Else
                    GC.SuppressFinalize(SafeBaseStream)
                End If
                SerialPort1 = Nothing
                SafeBaseStream = Nothing
            End If

            TSB_ConnectionStatus.Image = My.Resources.Disconnected
            TSB_ConnectionStatus.Text = "Disconnected"
            TSB_ConnectionStatus.ToolTipText = "Disconnected" & vbCr & "Click to manually connect"

            ' Re-enabling this timer lets ScopeConnectionCheckTimer_Tick run again while
            ' disconnected.
            ScopeConnectionCheckTimer.Enabled = True


            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 95, TSB_ConnectionStatus.Bounds.Y + 27)
            Connection.Connected = False

            MenuBar_Update()

        End Try

    End Sub

    ''' <summary>
    ''' Consumes DataReceived from the front until it is empty. i stays 0, so only the first byte is
    ''' tested. A byte other than 83 is dropped. A byte of 83 starts a possible 9-byte header:
    ''' "START", two more bytes, and a big-endian file count in bytes 7 and 8.
    ''' </summary>
    Public Sub ParseSerialInput()
        Dim i As Integer = 0

        Do Until DataReceived.Length = 0
            If DataReceived(i) = 83 Then 'letter S
                ' Example: 4 buffered bytes give 5 to read, completing the 9-byte header; 9 or
                ' more give zero or less, and nothing is read.
                Dim BytesToRead = 9 - DataReceived.Length
                If BytesToRead > 0 Then
                    Dim WaitUntil As Date = Now.AddSeconds(1)
                    ' Busy-waits up to one second. On timeout the method returns with the partial
                    ' header still at the front, so the next poll appends to it and tries again.
                    Do Until SerialPort1.BytesToRead >= BytesToRead
                        If Now > WaitUntil Then
                            Exit Sub
                        End If
                    Loop
                    Array.Resize(DataReceived, DataReceived.Length + BytesToRead)
                    SerialPort1.Read(DataReceived, DataReceived.Length - BytesToRead, BytesToRead)
                End If

                ' With And rather than AndAlso, all five comparisons run; indexes 0 to 4 exist
                ' because the buffer holds at least 9 bytes here.
                If ChrW(DataReceived(0)) = "S" And ChrW(DataReceived(1)) = "T" And ChrW(DataReceived(2)) = "A" And ChrW(DataReceived(3)) = "R" And ChrW(DataReceived(4)) = "T" Then
                    'We have a start routine
                    'So now we've got our hands on that sweet sweet trace data. We have to decide whether the trace is relevant. 
                    DownloadFiles2()

                End If
                ' Zeroing the first byte makes the next pass drop it through the Else branch.
                ' After a download, the rest of a kept 8457-byte frame is then removed one byte at
                ' a time, and any byte equal to 83 in it is tested again as a possible header.
                DataReceived(0) = 0
            Else
                ' Removes the first byte by copying bytes 1 onward into an array one shorter,
                ' shrinking DataReceived and copying back: {5,83,84} becomes {83,84}. With one
                ' byte left, DataRemaining is empty and DataReceived ends at length 0, which ends
                ' the loop.
                Dim DataRemaining(DataReceived.Length - 2) As Byte
                Array.ConstrainedCopy(DataReceived, 1, DataRemaining, 0, DataReceived.Length - 1)
                Array.Resize(DataReceived, DataReceived.Length - 1)
                Array.Copy(DataRemaining, DataReceived, DataRemaining.Length)
                i = 0
            End If

        Loop

        Exit Sub

    End Sub

    ''' <summary>
    ''' Expects DataReceived to start with a 9-byte header and reads one frame of 8457 bytes: the
    ''' header plus an 8448-byte trace block. Several files are handled by recursion, one block per
    ''' call.
    ''' </summary>
    Public Sub DownloadFiles2()
        Dim NumFiles As Integer
        Dim TempDirectory As String
        Dim BytesToRead As Integer = 8457 - DataReceived.Length
        Dim WaitUntil As Date = Now.AddSeconds(3)
        Dim TempFilePath As String

        Dim TempData(8447) As Byte
        Dim TempFileName(15) As Char
        Dim DirectoryPath As String
        Dim FileName, FilePath As String
        Dim TempChar(255) As Char
        Dim Rand = 1

        Dim TempUInt16 As UInt16


        TempUInt16 = DataReceived(5)
        TempUInt16 <<= 8
        TempUInt16 = TempUInt16 Or DataReceived(6)

        ' Bytes 7 and 8 form the file count, high byte first: 0x01 and 0x02 give 258.
        NumFiles = DataReceived(7)
        NumFiles <<= 8
        NumFiles = NumFiles Or DataReceived(8)

        'Here's where we pick up that sweet sweet trace data

        If BytesToRead > 0 Then
            ' Waits up to three seconds for the rest of the frame. On timeout the port's pending
            ' text is read and discarded, and DataReceived is left as it was for ParseSerialInput
            ' to zero and drop its first byte.
            Do Until SerialPort1.BytesToRead >= BytesToRead
                If Now > WaitUntil Then
                    SerialPort1.ReadExisting()
                    Exit Sub
                End If
            Loop

            ' The buffer is sized to exactly one frame, so bytes beyond it stay in the port rather
            ' than in DataReceived.
            Array.Resize(DataReceived, 8457)
            SerialPort1.Read(DataReceived, DataReceived.Length - BytesToRead, BytesToRead)
        End If

        ' Copies the trace block that follows the header. If DataReceived already held more than
        ' 8457 bytes, only the first block is used here, and the surplus is handled at the
        ' recursion below.
        Array.ConstrainedCopy(DataReceived, 9, TempData, 0, 8448)


        DirectoryPath = My.Settings.FileDirectory


        Dim k As Integer

        ' The trace name comes from block offset 8128, one byte per char, up to 15 bytes, cut at
        ' the first zero byte. If none of the 15 is zero, the 16-element array keeps a null char
        ' as its last element, which ToTraceFileName turns into an underscore. A zero first byte
        ' gives an empty name, and the path ends in \.TRC.
        For k = 0 To 14
            TempFileName(k) = ChrW(TempData(8128 + k))
            If TempFileName(k) = ControlChars.NullChar Then
                Array.Resize(TempFileName, k)
                Exit For
            End If
        Next

        FileName = ToTraceFileName(New String(TempFileName))
        FilePath = DirectoryPath & "\" & FileName & ".TRC"

        ' While the path is taken, an underscore and Rand random letters from a to y are inserted
        ' before the first dot or at the end, and Rand grows by one each time. Next's upper bound
        ' is exclusive, so z never appears. TRACE becomes TRACE_q, then TRACE_q_xk; A.B becomes
        ' A_q.B, then A_q_xk.B.
        Do While File.Exists(FilePath)
            Dim TempRand As New Random()
            Array.Resize(TempChar, Rand)
            For k = 0 To Rand - 1
                TempChar(k) = ChrW(TempRand.Next(97, 122))
            Next
            Dim tempvalue As Integer = FileName.IndexOf(".")
            If tempvalue < 0 Then tempvalue = FileName.Length
            FileName = FileName.Insert(tempvalue, "_")
            FileName = FileName.Insert(tempvalue + 1, New String(TempChar))
            FilePath = DirectoryPath & "\" & FileName & ".TRC"
            Rand += 1
        Loop


        Array.Resize(TempChar, 255)


        Rand = 1

        Try
            ' The block is saved before NumFiles is consulted, so a count of 0 or 1 still produces
            ' one file. On failure the method returns with the full frame left in DataReceived,
            ' and no further files are read.
            SaveOTDRFileFromOVXInstrumentFile(FilePath, TempData)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Transfer Error")
            Exit Sub
        End Try


        ' Each further file is one more block after this one. It takes this block's place after the
        ' header, with one file fewer in the count, and is read and saved the same way.
        If NumFiles > 1 Then
            ' When the frame was topped up above, DataReceived is exactly 8457 bytes and only the
            ' header remains, so the recursive call reads the whole next block from the port.
            ' Surplus bytes already buffered instead become the start of that block.
            DataReceived = DataReceived.Take(9).Concat(DataReceived.Skip(8457)).ToArray()
            ' The count is rewritten high byte then low byte: 300 files becomes 299, stored as 1
            ' and 43. The call that sees a count of 1 saves the last block and does not recurse.
            DataReceived(7) = (NumFiles - 1) >> 8
            DataReceived(8) = (NumFiles - 1) And 255
            DownloadFiles2()
        End If

        ' With no files the buffer collapses to one zero byte, which the caller's loop drops.
        ' Otherwise the last block stays in DataReceived for ParseSerialInput to consume.
        If NumFiles = 0 Then
            Array.Resize(DataReceived, 1)
            DataReceived(0) = 0
        End If

    End Sub


    ''' <summary>
    ''' Uses a 10 ms interval while disconnected and 50 ms while connected, switching only from
    ''' exactly those values. A new low-priority background thread runs ConnectionManager when none
    ''' exists or the last one has finished. The timer then stops itself and does not tick again
    ''' until restarted; while the thread is alive, a tick does nothing.
    ''' </summary>
    Public Sub ConnectionManagerTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionManagerTimer.Tick
        If Connection.Connected = True And ConnectionManagerTimer.Interval = 10 Then
            ConnectionManagerTimer.Interval = 50
        ElseIf Connection.Connected = False And ConnectionManagerTimer.Interval = 50 Then
            ConnectionManagerTimer.Interval = 10
        End If

        If ConnectionManagerThread Is Nothing Then
            ConnectionManagerThread = New Thread(AddressOf ConnectionManager)
            ConnectionManagerThread.Priority = ThreadPriority.Lowest
            ConnectionManagerThread.IsBackground = True
            ConnectionManagerThread.Start()
            ConnectionManagerTimer.Stop()
        ElseIf ConnectionManagerThread.IsAlive Then
            'Do nothing
        Else
            ConnectionManagerThread = New Thread(AddressOf ConnectionManager)
            ConnectionManagerThread.Priority = ThreadPriority.Lowest
            ConnectionManagerThread.IsBackground = True
            ConnectionManagerThread.Start()
            ConnectionManagerTimer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Works like TestCurrentConnection2 but reads into a local 65001-byte buffer, and only once
    ''' more than 1000 bytes are pending. Smaller amounts stay in the port until a later poll.
    ''' Frames found here go to the DownloadFiles2 overload that takes a start index.
    ''' </summary>
    Public Sub TestCurrentConnection()
        Dim InBuffer(65000) As Byte
        Dim LengthAtStart As Integer
        Dim NumBytesToRead As Integer


        If TSB_ConnectionStatus.Text <> "Connected" Then
            'We weren't connected before, so now we are
            TSB_ConnectionStatus.Text = "Connected"
            TSB_ConnectionStatus.ToolTipText = "Connected to " & Connection.InstrumentModel & " v." & Connection.InstrumentVersion.ToString & vbNewLine & "on " & Connection.PortName & " at " & Connection.BaudRate.ToString & " bits/second"
            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 139, TSB_ConnectionStatus.Bounds.Y + 27)

            TSB_ConnectionStatus.Image = My.Resources.Connected

        End If

        Try
            If SerialPort1.IsOpen = False Then
                SerialPort1.Open()
                SafeBaseStream = SerialPort1.BaseStream
            End If

            ' Runs only when the base stream reports it can seek; each byte read there is followed
            ' by restoring the saved position.
            If SerialPort1.BaseStream.CanSeek Then
                Dim BaseStreamPosition = SerialPort1.BaseStream.Position
                Dim tempbyte = SerialPort1.BaseStream.ReadByte()
                SerialPort1.BaseStream.Position = BaseStreamPosition
                tempbyte = SerialPort1.BaseStream.ReadByte()
                SerialPort1.BaseStream.Position = BaseStreamPosition
                tempbyte = SerialPort1.BaseStream.ReadByte()
            End If

            NumBytesToRead = SerialPort1.BytesToRead
            If NumBytesToRead > 1000 Then
                ' More than 65001 pending bytes would make Read throw, which the Catch treats as a
                ' lost connection.
                SerialPort1.Read(InBuffer, 0, NumBytesToRead)
                ' Stops 9 bytes short of the end so i + 8 stays inside the data; with 1200 bytes
                ' the last start tested is 1190. Scanning continues after a match, so a later
                ' START, including one inside trace bytes, triggers another download.
                For i As Integer = 0 To NumBytesToRead - 10
                    If InBuffer(i) = Asc("S") And InBuffer(i + 1) = Asc("T") And InBuffer(i + 2) = Asc("A") And InBuffer(i + 3) = Asc("R") And InBuffer(i + 4) = Asc("T") Then
                        'We have a start routine
                        'So now we've got our hands on that sweet sweet trace data. We have to decide whether the trace is relevant. 
                        Array.Resize(InBuffer, NumBytesToRead)
                        Dim tempuint As UInt16 = InBuffer(i + 5)
                        tempuint <<= 8
                        tempuint = tempuint Or InBuffer(i + 6)

                        Dim tempint As Integer

                        ' Bytes i+7 and i+8 hold the file count, high byte first.
                        tempint = InBuffer(i + 7)
                        tempint <<= 8
                        tempint = tempint Or InBuffer(i + 8)

                        ' The buffer has been cut to the bytes actually read, so the callee's
                        ' Data.Length minus StartIndex counts only received block bytes. The block
                        ' starts right after the 9-byte header.
                        DownloadFiles2(InBuffer, i + 9, tempint)
                    ElseIf InBuffer(i) = Asc("S") And InBuffer(i + 1) = Asc("C") And InBuffer(i + 2) = Asc("P") Then
                        'We have an error report
                    End If
                Next
            End If

        Catch
            'If we got here, there's a problem with the connection.
            If SerialPort1 IsNot Nothing Then
                If SerialPort1.IsOpen = True Then
                    SerialPort1.Close()
                Else
                    GC.SuppressFinalize(SafeBaseStream)
                End If
                SerialPort1 = Nothing
                SafeBaseStream = Nothing
            End If

            TSB_ConnectionStatus.Image = My.Resources.Disconnected
            TSB_ConnectionStatus.Text = "Disconnected"
            TSB_ConnectionStatus.ToolTipText = "Disconnected" & vbCr & "Click to manually connect"

            ScopeConnectionCheckTimer.Enabled = True


            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), TSB_ConnectionStatus.ToolTipText, TSB_ConnectionStatus.Bounds.X - 95, TSB_ConnectionStatus.Bounds.Y + 27)
            Connection.Connected = False

            MenuBar_Update()
            ' Only this variant also resets the connect button's tooltip on failure.
            TSB_Connect.ToolTipText = "Start VI: *Instrument not connected*"

        End Try

    End Sub

    ''' <summary>
    ''' Handles only the two OTDR models; for any other model nothing is saved. The first block
    ''' comes from Data starting at StartIndex and is topped up from the port if short. Each further
    ''' block is read whole from the port, with no header between blocks.
    ''' </summary>
    Public Sub DownloadFiles2(ByRef Data() As Byte, ByVal StartIndex As Integer, ByVal NumFiles As Integer)
        Dim TempData(8447) As Byte
        Dim TempOTDRFile(8447) As Byte
        Dim BytesToRead As Integer
        Dim Rand = 1
        Dim DataLength As Integer = Data.Length - StartIndex
        Dim TempFileName(15) As Char
        Dim newnode As New TreeNode
        Dim FileName As String
        Dim TempChar(255) As Char
        Dim DirectoryPath As String
        Dim FilePath As String

        DirectoryPath = My.Settings.FileDirectory


        If Connection.InstrumentModel = "OVX (OTDR)" Or Connection.InstrumentModel = "OVP (OTDR)" Then
            'OTDR
            If DataLength < 8448 Then
                Dim RamBufferStartDate As Date = Now 'Giving the OTDR 3 seconds to buffer itself
                Dim RamBufferTimeout = RamBufferStartDate.AddSeconds(3)
                ' Example: Data of 1200 bytes with StartIndex 9 holds 1191 block bytes, so 7257
                ' are awaited. Data's bytes go to offsets 0 to 1190, and the port's bytes follow
                ' from 1191.
                BytesToRead = 8448 - DataLength
                Do Until SerialPort1.BytesToRead >= BytesToRead
                    If Now > RamBufferTimeout Then
                        MessageBox.Show("File transfer failed. Please restart the instrument and try again.", "Warning", MessageBoxButtons.OK)
                        ' Pending input is discarded so the partial block is not scanned again on
                        ' a later poll.
                        SerialPort1.DiscardInBuffer()
                        Exit Sub
                    End If
                Loop
                SerialPort1.Read(TempData, 0, BytesToRead)
                ' Shrinks TempData to the bytes read so CopyTo writes exactly the missing tail; at
                ' 8448 it would not fit after DataLength bytes.
                Array.Resize(TempData, BytesToRead)
                Array.Copy(Data, StartIndex, TempOTDRFile, 0, DataLength)
                TempData.CopyTo(TempOTDRFile, DataLength)
            Else
                ' Only the first 8448 bytes after StartIndex are used. Any later bytes already in
                ' Data are not used for the following files, which are read from the port instead.
                Array.Copy(Data, StartIndex, TempOTDRFile, 0, 8448)
            End If

            Dim k As Integer

            ' Same name rule as the other DownloadFiles2: offset 8128, up to 15 bytes, cut at the
            ' first zero byte. A name with no zero byte keeps a trailing null char, which becomes
            ' an underscore.
            For k = 0 To 14
                TempFileName(k) = ChrW(TempOTDRFile(8128 + k))
                If TempFileName(k) = ControlChars.NullChar Then
                    Array.Resize(TempFileName, k)
                    Exit For
                End If
            Next

            FileName = ToTraceFileName(New String(TempFileName))
            FilePath = DirectoryPath & "\" & FileName & ".TRC"

            Do While File.Exists(FilePath)
                Dim TempRand As New Random()
                Array.Resize(TempChar, Rand)
                For k = 0 To Rand - 1
                    TempChar(k) = ChrW(TempRand.Next(97, 122))
                Next
                Dim tempvalue As Integer = FileName.IndexOf(".")
                If tempvalue < 0 Then tempvalue = FileName.Length
                FileName = FileName.Insert(tempvalue, "_")
                FileName = FileName.Insert(tempvalue + 1, New String(TempChar))
                FilePath = DirectoryPath & "\" & FileName & ".TRC"
                Rand += 1
            Loop


            Array.Resize(TempChar, 255)

            Rand = 1

            Try
                SaveOTDRFileFromOVXInstrumentFile(FilePath, TempOTDRFile)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Transfer Error")
                Exit Sub
            End Try


            ' A count of 0 behaves like 1: the block already saved is the only file.
            If NumFiles = 0 Then Exit Sub

            For j As Integer = 1 To NumFiles - 1
                Array.Resize(TempOTDRFile, 8448)
                Dim BlockTimeout As Date = Now.AddSeconds(3)
                ' Each further block gets its own three-second wait for all 8448 bytes.
                Do Until SerialPort1.BytesToRead >= 8448
                    If Now > BlockTimeout Then
                        MessageBox.Show("File transfer failed. Please restart the instrument and try again.", "Warning", MessageBoxButtons.OK)
                        SerialPort1.DiscardInBuffer()
                        Exit Sub
                    End If
                Loop
                SerialPort1.Read(TempOTDRFile, 0, 8448)

                ' Here the array is 15 long rather than 16. A name with no zero byte therefore
                ' keeps exactly 15 chars and, unlike the first file, gains no trailing underscore.
                Array.Resize(TempFileName, 15)


                For k = 0 To 14
                    TempFileName(k) = ChrW(TempOTDRFile(8128 + k))
                    If TempFileName(k) = ControlChars.NullChar Then
                        Array.Resize(TempFileName, k)
                        Exit For
                    End If
                Next

                FileName = ToTraceFileName(New String(TempFileName))
                FilePath = DirectoryPath & "\" & FileName & ".TRC"


                Do While File.Exists(FilePath)
                    Dim TempRand As New Random()
                    Array.Resize(TempChar, Rand)
                    For k = 0 To Rand - 1
                        TempChar(k) = ChrW(TempRand.Next(97, 122))
                    Next
                    Dim tempvalue As Integer = FileName.IndexOf(".")
                    If tempvalue < 0 Then tempvalue = FileName.Length
                    FileName = FileName.Insert(tempvalue, "_")
                    FileName = FileName.Insert(tempvalue + 1, New String(TempChar))
                    FilePath = DirectoryPath & "\" & FileName & ".TRC"
                    Rand += 1
                Loop


                Array.Resize(TempChar, 255)

                Rand = 1

                Try
                    SaveOTDRFileFromOVXInstrumentFile(FilePath, TempOTDRFile)

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Transfer Error")
                    ' A save error ends the loop, and blocks not yet read stay in the port's input
                    ' buffer.
                    Exit For
                End Try

            Next

        End If

    End Sub


    ''' <summary>
    ''' Acts only for the Video Scope model and disables itself first, so the question is asked
    ''' once; answering No leaves the timer off. For other models it stays enabled and checks again
    ''' on each tick.
    ''' </summary>
    Private Sub ScopeConnectionCheckTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScopeConnectionCheckTimer.Tick
        If Connection.InstrumentModel = "Video Scope" Then
            ScopeConnectionCheckTimer.Enabled = False


            If MessageBox.Show("Download files from attached video scope instrument?" & vbNewLine & vbNewLine & "(If you select no, the software will need to be restarted to see this message again)", "Video Scope", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.No Then

                Exit Sub

            End If

            FolderBrowserDialog_ScopeSave.Description = "Select a folder for the scope files to be downloaded."
            If FolderBrowserDialog_ScopeSave.ShowDialog <> Windows.Forms.DialogResult.Cancel Then

                ' Once a folder is chosen, a single byte of value 16 is written to the port;
                ' nothing here reads a reply.
                SerialPort1.Write(New Byte() {16}, 0, 1)

            End If
        End If

    End Sub


    ''' <summary>
    ''' Dumps 2000 LTS-1500 records of three measurements each to a user-chosen .lts file. The
    ''' connection thread is suspended for the transfer. It is resumed on the early returns, on
    ''' success, and when the Try rethrows.
    ''' </summary>
    Public Sub DownloadLTS1500Files()
        Dim DumpTempChar(12000) As Char
        Dim LTSTemp(1999) As OldLTSFile
        Dim LTSNum As Integer

        Me.Refresh()

        If frmEnterCOMPort.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

        Dim PortString As String
        PortString = CType(frmEnterCOMPort.ListBox1.SelectedItem, String)

        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.Filter = "LTS Dump File (*.lts)|*.lts"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.DefaultExt = ".lts"
        SaveFileDialog1.FileName = ""

        If SaveFileDialog1.ShowDialog() <> DialogResult.Cancel Then
            If ConnectionManagerThread IsNot Nothing Then
                ConnectionManagerThread.Suspend()
            End If
            LTSDumpFileName = SaveFileDialog1.FileName

            Me.Refresh()

            'Initialize LTS Port
            SerialPort1.Close()

            ' The port is reconfigured in place for the LTS-1500 at 19200 bits/second with a
            ' two-second read timeout, replacing the instrument settings.
            SerialPort1.PortName = PortString
            SerialPort1.BaudRate = 19200
            SerialPort1.ReadTimeout = 2000
            SerialPort1.WriteTimeout = 50
            ' SendCommand closes or never opens the port when opening, writing or the five-attempt
            ' wait for an "f" reply fails, so the IsOpen check below is how its outcome is read.
            SendCommand(Chr(18))

            If SerialPort1.IsOpen = False Then
                MessageBox.Show("Please make sure the COM port is set correctly, the USB cable is connected to the LTS-1500, and that it is turned on.", "Transfer Failed", MessageBoxButtons.OK)
                If ConnectionManagerThread IsNot Nothing Then
                    ConnectionManagerThread.Resume()
                End If
                Exit Sub
            End If


            Threading.Thread.Sleep(1000)

            Dim LTSFile As StreamWriter = Nothing
            Try

            For LTSNum = 0 To 1999
                LTSTemp(LTSNum) = New OldLTSFile
                For MeasNum As Integer = 0 To 2
                    LTSTemp(LTSNum).Measurement(MeasNum) = New OldLTSFileMeasurement
                    ' Each measurement waits at most 500 ms for at least two bytes. A timeout
                    ' abandons the whole dump before any file is written.
                    Dim LTSWait As Integer = CInt(My.Computer.Clock.TickCount) + 500
                    Do Until SerialPort1.BytesToRead >= 2

                        If CInt(My.Computer.Clock.TickCount) > LTSWait Then
                            MessageBox.Show("Please make sure the COM port is set correctly, the USB cable is connected to the LTS-1500, and that it is turned on.", "Transfer Failed", MessageBoxButtons.OK)
                            If ConnectionManagerThread IsNot Nothing Then
                                ConnectionManagerThread.Resume()
                            End If
                            Exit Sub

                        End If

                    Loop
                    ' The object created above is replaced by the one
                    ' DecodeStupidOldLTSFormatBytes returns; its Valid flag decides how many more
                    ' bytes are read here.
                    LTSTemp(LTSNum).Measurement(MeasNum) = DecodeStupidOldLTSFormatBytes.Measurement(0)
                    If LTSTemp(LTSNum).Measurement(MeasNum).Valid = True Then

                        ' A valid value arrives as four ASCII digits and one more byte:
                        ' '1','2','3','4' give 10 + 2 + 0.3 + 0.04 = 12.34, and the fifth byte is
                        ' read and discarded. An invalid one consumes a single byte.
                        Dim TempInteger As Integer
                        TempInteger = SerialPort1.ReadByte - 48
                        LTSTemp(LTSNum).Measurement(MeasNum).Measurement = TempInteger * 10
                        TempInteger = SerialPort1.ReadByte - 48
                        LTSTemp(LTSNum).Measurement(MeasNum).Measurement += TempInteger
                        TempInteger = SerialPort1.ReadByte - 48
                        LTSTemp(LTSNum).Measurement(MeasNum).Measurement += (TempInteger / 10)
                        TempInteger = SerialPort1.ReadByte - 48
                        LTSTemp(LTSNum).Measurement(MeasNum).Measurement += (TempInteger / 100)
                        TempInteger = SerialPort1.ReadByte
                    Else
                        Dim TempInteger As Integer
                        TempInteger = SerialPort1.ReadByte
                    End If

                Next
            Next

            ' The file is created only after all 6000 measurements are read, so a failed read
            ' leaves no partial dump.
            LTSFile = New StreamWriter(LTSDumpFileName)

            Dim WavelengthString As String
            Dim UnitString As String
            Dim MeasString As String

            For LTSNum = 0 To 1999

                For MeasNum As Integer = 0 To 2
                    WavelengthString = LTSTemp(LTSNum).Measurement(MeasNum).Wavelength.ToString
                    ' Each measurement becomes a block: <F12.0>, the wavelength, the signed value,
                    ' a 0 line, </F12.0> and a blank line. In that tag, 12 is the record index and
                    ' 0 the measurement index.
                    LTSFile.Write("<F")
                    LTSFile.Write(LTSNum.ToString)
                    LTSFile.Write(".")
                    LTSFile.Write(MeasNum.ToString)
                    LTSFile.Write(">")
                    LTSFile.Write(vbNewLine)
                    LTSFile.Write(WavelengthString)
                    LTSFile.Write(vbNewLine)
                    ' The sign comes only from the Positive flag and is put in front of the
                    ' value's text.
                    If LTSTemp(LTSNum).Measurement(MeasNum).Positive = True Then
                        UnitString = ""
                    Else
                        UnitString = "-"
                    End If
                    UnitString += LTSTemp(LTSNum).Measurement(MeasNum).Measurement.ToString
                    ' An over-range reading is written as 99.99 or -99.99 according to its sign.
                    ' The Double is turned into text with the current culture, as the value above
                    ' is.
                    If LTSTemp(LTSNum).Measurement(MeasNum).OverRange = True Then
                        If LTSTemp(LTSNum).Measurement(MeasNum).Positive = True Then
                            UnitString = 99.99
                        Else
                            UnitString = -99.99
                        End If

                    End If
                    LTSFile.Write(UnitString)
                    LTSFile.Write(vbNewLine)
                    LTSFile.Write(0)
                    LTSFile.Write(vbNewLine)
                    LTSFile.Write("</F")
                    LTSFile.Write(LTSNum.ToString)
                    LTSFile.Write(".")
                    LTSFile.Write(MeasNum.ToString)
                    LTSFile.Write(">")
                    LTSFile.Write(vbNewLine)
                    LTSFile.Write(vbNewLine)

                Next
            Next

            LTSFile.Close()
            Catch
                If ConnectionManagerThread IsNot Nothing Then
                    ConnectionManagerThread.Resume()
                End If
                If LTSFile IsNot Nothing Then
                    LTSFile.Close()
                End If
                Throw
            End Try

            If ConnectionManagerThread IsNot Nothing Then
                ConnectionManagerThread.Resume()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Opens or flushes SerialPort1, then sends Command up to five times until
    ''' MySerialPort.RecieveLine returns "f". It returns nothing. Callers see the result through
    ''' SerialPort1.IsOpen, which is False after a failed open, and this method closes the port
    ''' after a failed write or after five replies other than "f".
    ''' </summary>
    Private Sub SendCommand(ByVal Command As String)
        Dim ResponseString As String = Nothing
        Dim Attempts As Int16 = 0
        Dim SerialFlushBegin As Date = Nothing
        Dim SerialFlushStart As Date = Nothing
        Dim ResponseStart As Date = Nothing
        Dim SerialFlushEnd As Date = Nothing

        ' SerialFailed is cleared at entry. If it becomes True during an attempt, the retry loop
        ' ends early and the port is not closed below.
        SerialFailed = False

        If SerialPort1.IsOpen = False Then
            Try
                SerialPort1.Open()
            Catch ex As Exception
                'Check the serial port again,      wait 300 ms and try again
                SerialFlushBegin = Now.AddMilliseconds(300)
                ' Busy-waits 300 ms before the single retry; a second failure returns with the
                ' port still closed.
                Do Until Now > SerialFlushBegin

                Loop
                Try
                    SerialPort1.Open()
                Catch ex2 As Exception

                    Exit Sub
                End Try
            End Try
        Else
            'Serial port is already open. Clear everything.
            Try
                ' When the port is already open, unread input is discarded so an old reply cannot
                ' be taken for this command's answer.
                If SerialPort1.BytesToRead <> 0 Then
                    SerialPort1.DiscardInBuffer()
                End If
            Catch ex As Exception
                SerialFlushStart = Now.AddMilliseconds(250)
                Do Until Now > SerialFlushStart

                Loop
                Try
                    If SerialPort1.BytesToRead <> 0 Then
                        SerialPort1.DiscardInBuffer()
                    End If
                Catch ex2 As Exception

                    Exit Sub
                End Try
            End Try
        End If

        Do

            Try
                SerialPort1.Write(Command)
            Catch ex As Exception
                Try
                    SerialPort1.Close()
                Catch ex2 As Exception

                End Try
                Exit Sub

            End Try
            ResponseString = MySerialPort.RecieveLine(SerialPort1)

            Attempts += 1

            If ResponseString = "f" Then
                Exit Do
            Else
                ' After a wrong reply, waits 240 ms and discards whatever else arrived before
                ' resending.
                ResponseStart = Now.AddMilliseconds(240)
                Do Until Now > ResponseStart

                Loop
                Try
                    If SerialPort1.BytesToRead <> 0 Then
                        SerialPort1.DiscardInBuffer()
                    End If
                Catch ex As Exception
                    Try
                        SerialPort1.Close()
                    Catch ex2 As Exception

                    End Try
                    Exit Sub
                End Try
            End If
        Loop Until (Attempts >= 5) Or SerialFailed = True

        ' A missing "f" after the attempts closes the port, which DownloadLTS1500Files treats as a
        ' failed connection.
        If ResponseString <> "f" And SerialFailed = False Then
            Try
                SerialPort1.Close()
            Catch ex As Exception

            End Try
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Replaces each char listed by Path.GetInvalidFileNameChars with an underscore, keeping the
    ''' length: "A/B:1" becomes "A_B_1", and an empty name stays empty.
    ''' </summary>
    Private Shared Function ToTraceFileName(ByVal Name As String) As String
        Dim NameChars As Char() = Name.ToCharArray()
        Dim InvalidChars As Char() = Path.GetInvalidFileNameChars()
        For n As Integer = 0 To NameChars.Length - 1
            If Array.IndexOf(InvalidChars, NameChars(n)) >= 0 Then
                NameChars(n) = "_"c
            End If
        Next
        Return New String(NameChars)
    End Function

End Class
