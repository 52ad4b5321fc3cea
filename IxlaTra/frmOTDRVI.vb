''' <summary>
''' Mirrors an instrument's 320x240 screen over frmMain's serial port and sends mouse and key input
''' back to it as single command bytes. On load it disables the main form, suspends that form's
''' connection manager thread and runs a reply handshake. A timer then polls the port and reads one
''' command byte per tick, which selects a run-length-encoded frame, a palette download or a
''' calibration dump. Frames are decoded through a 256-entry palette into an in-memory 24-bit
''' bitmap, whose fixed header is built once, and then loaded into PictureBox1. WndProc turns
''' presses outside the drawn buttons into caption hits so the borderless window can be dragged,
''' while FormClick maps the same button rectangles to command bytes. Any failed serial write sets
''' COMErrorFlag and closes the form, and closing restores the main form.
''' </summary>
Public Class frmOTDRVI
    ''' <summary>
    ''' Selects the table ReadFrame decodes with: 0 uses Palette, and 1 and 2 use Palette1 and
    ''' Palette2. With any other value no pixel is written, although the write position still
    ''' advances. TimerTick sets 1 or 2 on commands 72 and 73, and nothing in this form sets it back
    ''' to 0, so later 70 and 71 frames keep the last palette chosen.
    ''' </summary>
    Public ActivePalette As Integer = 0
    ''' <summary>
    ''' Blank image shown on load and on reconnect. ReadFrame replaces the picture each frame but
    ''' skips disposing this object, so it can be shown again later.
    ''' </summary>
    Public image As New Bitmap(320, 240, Imaging.PixelFormat.Format24bppRgb)
    ''' <summary>
    ''' Default palette filled by BuildPalette. Dim (256) gives 257 slots and only 0 to 255 are
    ''' filled, which covers every value a byte colour index can take.
    ''' </summary>
    Dim Palette(256) As Color
    ''' <summary>
    ''' Palettes 1 to 5 start as copies of Palette and are overwritten by LoadPalette; only Palette1
    ''' and Palette2 are read by ReadFrame.
    ''' </summary>
    Dim Palette1(256) As Color
    Dim Palette2(256) As Color
    Dim Palette3(256) As Color
    Dim Palette4(256) As Color
    Dim Palette5(256) As Color
    Dim CurrentScreen As Integer
    ''' <summary>
    ''' Set when a serial write throws, when the timer's port check throws or when the load
    ''' handshake times out. It suppresses the closing command byte and makes the next timer tick
    ''' close the form.
    ''' </summary>
    Dim COMErrorFlag As Boolean = False

    ''' <summary>
    ''' Moment the current frame's wait began; it feeds the millisecond figure in Label1.
    ''' </summary>
    Dim MasterTimer As Date

    Private Bitmap(54 + 3 * 320 * 240 - 1) As Byte ' Bitmap is 3 bytes per pixel plus the header

    Dim Model, Version As Integer
    Dim UsingErrorCheck As Boolean = False
    ''' <summary>
    ''' Holds the 54-byte header followed by 3 bytes per pixel. The header is written once at load
    ''' and ReadFrame rewrites pixel bytes in place, so pixels a short frame does not reach keep
    ''' their previous colours.
    ''' </summary>
    Private BitmapStream As New System.IO.MemoryStream

    Public Const SCREEN_SCAN = 0
    Public Const SCREEN_EVENT = 1
    Public Const SCREEN_FILE = 2
    Public Const SCREEN_LTS = 3

    ''' <summary>
    ''' Win32 hit-test message and the two results WndProc swaps between.
    ''' </summary>
    Const WM_NCHITTEST As Integer = &H84
    Const HTCLIENT As Integer = &H1
    Const HTCAPTION As Integer = &H2

    ''' <summary>
    ''' True while the compact picture-only view is shown.
    ''' </summary>
    Dim Minimized As Boolean = False

    ''' <summary>
    ''' For a hit test the base result is computed first. When that result is client area outside
    ''' every button rectangle, it is replaced with a caption result so Windows drags the window.
    ''' Button areas keep the client result, so only they raise the Click event that FormClick
    ''' handles. The rectangles here must stay identical to FormClick's, or buttons stop responding
    ''' or turn into drag handles.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_NCHITTEST
                Dim pos As New Point
                ' LParam packs the screen X in its low 16 bits and Y in the next 16. Reading them
                ' as signed Int16 keeps negative coordinates on monitors left of or above the
                ' primary one.
                pos.X = BitConverter.ToInt16(BitConverter.GetBytes(m.LParam.ToInt64()), 0)
                pos.Y = BitConverter.ToInt16(BitConverter.GetBytes(m.LParam.ToInt64()), 2)
                pos = Me.PointToClient(pos)

                ' The base handler runs before any early exit, so m.Result already holds its
                ' answer, and leaving through Exit Sub keeps that answer.
                MyBase.WndProc(m)
                ' Bounds are exclusive, so a point exactly on an edge, such as X = 234, counts as
                ' outside the button and drags the window.
                If pos.X > 234 And pos.X < 304 And pos.Y > 318 And pos.Y < 353 Then Exit Sub 'F1/F2
                If pos.X > 84 And pos.X < 154 And pos.Y > 300 And pos.Y < 353 Then Exit Sub 'PAUSE
                If pos.X > 22 And pos.X < 92 And pos.Y > 395 And pos.Y < 430 Then Exit Sub 'DATA
                If pos.X > 22 And pos.X < 92 And pos.Y > 473 And pos.Y < 508 Then Exit Sub 'SIGNAL
                If pos.X > 234 And pos.X < 304 And pos.Y > 550 And pos.Y < 585 Then Exit Sub 'F3/F4
                If pos.X > 84 And pos.X < 154 And pos.Y > 550 And pos.Y < 585 Then Exit Sub 'ON/OFF

                If pos.X > 160 And pos.X < 225 And pos.Y > 420 And pos.Y < 485 Then Exit Sub 'ENTER
                If pos.X > 160 And pos.X < 225 And pos.Y > 370 And pos.Y < 420 Then Exit Sub 'UP
                If pos.X > 160 And pos.X < 225 And pos.Y > 485 And pos.Y < 535 Then Exit Sub 'DOWN
                If pos.X > 110 And pos.X < 160 And pos.Y > 420 And pos.Y < 485 Then Exit Sub 'LEFT
                If pos.X > 225 And pos.X < 275 And pos.Y > 420 And pos.Y < 485 Then Exit Sub 'RIGHT


                ' Only plain client hits are promoted, so borders and other areas keep whatever
                ' result the base handler gave.
                If m.Result = CType(HTCLIENT, IntPtr) Then
                    m.Result = CType(HTCAPTION, IntPtr)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select


    End Sub

    ''' <summary>
    ''' Sets up the mirror. The main form stays disabled and its connection manager thread suspended
    ''' until FormClosing reverses both, so nothing else reads the shared port while this form uses
    ''' it. The palette and bitmap header must exist before the first frame is decoded.
    ''' </summary>
    Private Sub frmVirtualScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        frmMain.Enabled = False
        PictureBox1.Image = image
        BuildPalette()
        Call BuildBitmapHeader()

        ComTimer.Start()
        ' AutoMax shows the port rate in whole kb/s, so 115200 baud reads 115kb/s.
        AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000) & "kb/s"
        frmMain.ConnectionManagerThread.Suspend()
        ' Sends 3, then scans the reply for byte 79 directly followed by 75, skipping anything
        ' else. Each byte gets one second, and a timeout sets COMErrorFlag so the first timer tick
        ' closes the form. Replies 12, 79, 75 succeed. Replies 79, 79, 75 do not, because the
        ' second 79 is consumed as the byte after the first one and the 75 then arrives without a
        ' leading 79.
        Call SendByte(3)
        Do
            If WaitForBytesWithTimeout(1, 1000) = False Then COMErrorFlag = True : Exit Do
            If CByte(frmMain.SerialPort1.ReadByte()) = 79 Then
                If WaitForBytesWithTimeout(1, 1000) = False Then COMErrorFlag = True : Exit Do
                If CByte(frmMain.SerialPort1.ReadByte()) = 75 Then Exit Do
            End If
        Loop
        If COMErrorFlag = False Then
            ' Byte 30 is sent only after the handshake succeeded.
            Call SendByte(30)
        End If
    End Sub

    ''' <summary>
    ''' Reverses Load: command 4 is skipped once the port has failed, while the main form and its
    ''' thread are restored whatever caused the close.
    ''' </summary>
    Private Sub frmVirtualScreen_Close(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If COMErrorFlag = False Then
            Call SendByte(4)
        End If
        frmMain.Enabled = True
        frmMain.ConnectionManagerThread.Resume()
    End Sub

    ''' <summary>
    ''' Reads one command byte per tick and dispatches on it. Frame commands 70 to 73 differ only in
    ''' whether a checksum header follows and which palette decodes the pixels. Command 80 must be
    ''' followed by 65, 76 and a palette number, or the consumed bytes are dropped silently. Any
    ''' unknown byte flushes all pending input, so the next tick starts at a fresh command.
    ''' </summary>
    Private Sub TimerTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComTimer.Tick
        If COMErrorFlag = True Then Me.Close() : Exit Sub
        Dim Data As Integer
        Try
            ' Only the port checks are inside the Try; the ReadByte calls below wait until data
            ' arrives or the port's read timeout elapses.
            If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
            ' More than 100000 queued bytes are discarded instead of replayed, so the mirror skips
            ' stale frames; if the discard empties the buffer the tick ends.
            If frmMain.SerialPort1.BytesToRead > 100000 Then
                frmMain.SerialPort1.ReadExisting()
                If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
            End If
        Catch ex As Exception
            COMErrorFlag = True
            Me.Close()
            Exit Sub
        End Try

        Data = frmMain.SerialPort1.ReadByte()
        If Data = 70 Then
            ' Command 70 leaves ActivePalette as it was. Commands 71 to 73 switch checksum
            ' checking on for one ReadFrame call and off again afterwards.
            UsingErrorCheck = False
            Me.Cursor = Cursors.WaitCursor
            Call ReadFrame()
            Me.Cursor = Cursors.Arrow
        ElseIf Data = 71 Then
            UsingErrorCheck = True
            Me.Cursor = Cursors.WaitCursor
            Call ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
        ElseIf Data = 72 Then
            ActivePalette = 1
            UsingErrorCheck = True
            Me.Cursor = Cursors.WaitCursor
            Call ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
        ElseIf Data = 73 Then
            ActivePalette = 2
            UsingErrorCheck = True
            Me.Cursor = Cursors.WaitCursor
            Call ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
        ElseIf Data = 67 Then 'REALTIME CAL VIEW
            Call ReadCal()
        ElseIf Data = 80 Then 'Palette Change
            ' These reads have no preceding wait, so they rely on the bytes already being buffered
            ' or arriving within the port's read timeout.
            Data = frmMain.SerialPort1.ReadByte()
            If Data = 65 Then
                Data = frmMain.SerialPort1.ReadByte()
                If Data = 76 Then
                    Data = frmMain.SerialPort1.ReadByte()
                    ' Each palette load is answered with a reply byte. A number outside 1 to 5
                    ' loads nothing and leaves the 768 palette bytes buffered, where the next
                    ' ticks read them as commands.
                    If Data = 1 Then Call LoadPalette(1) : Call SendByte(31)
                    If Data = 2 Then Call LoadPalette(2) : Call SendByte(32)
                    If Data = 3 Then Call LoadPalette(3) : Call SendByte(33)
                    If Data = 4 Then Call LoadPalette(4) : Call SendByte(34)
                    If Data = 5 Then Call LoadPalette(5) : Call SendByte(200)

                End If
            End If
        Else
            ' Clears whatever follows an unrecognised byte so stray frame data is not read as
            ' commands.
            frmMain.SerialPort1.ReadExisting()
        End If


    End Sub

    ''' <summary>
    ''' Waits up to two seconds for an 8128-byte block, reads it into data and shows a message box.
    ''' On timeout it returns with whatever arrived still buffered, so the next tick treats those
    ''' bytes as commands.
    ''' </summary>
    Private Sub ReadCal()
        Dim index As Integer
        Dim data(8128) As Byte
        Dim data2(8128) As Byte
        Dim data3(8128) As Byte
        Dim data4(8128) As Byte
        Dim data5(8128) As Byte
        Dim timeout As Date = Now.AddSeconds(2)

        Do Until frmMain.SerialPort1.BytesToRead >= 8128
            If Now > timeout Then
                'LAMP ERROR!
                Exit Sub
            End If
        Loop
        frmMain.SerialPort1.Read(data, 0, 8128)
        MessageBox.Show(data.ToString, "Test", MessageBoxButtons.OK, MessageBoxIcon.None)
    End Sub


    ''' <summary>
    ''' Reads one frame during a speed change only to prove the new rate works, and draws nothing.
    ''' It needs the command byte plus at least five more within three seconds. It skips the three
    ''' checksum-header bytes for 71 to 73, reads the 32-bit size, waits up to two seconds for that
    ''' many bytes and then discards everything. Unlike ReadFrame, the two-second limit is not
    ''' extended while bytes keep arriving.
    ''' </summary>
    Private Function ReadFrameTest() As Boolean
        Dim DataSize As Integer
        Dim Data As Byte
        Dim timeout As Date = Now.AddSeconds(3)

        Do Until frmMain.SerialPort1.BytesToRead >= 6
            If Now > timeout Then
                'ERROR!
                Return False
            End If
        Loop

        ' The command byte is read here because the speed routines call this directly after
        ' sending 75, so TimerTick never sees this frame.
        Data = frmMain.SerialPort1.ReadByte()
        If Data = 71 Or Data = 72 Or Data = 73 Then 'Using Error Checking Protocol
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
        End If
        ' Same most-significant-first size layout as ReadFrame: bytes 0, 0, 1, 44 give 300.
        DataSize = frmMain.SerialPort1.ReadByte()
        DataSize <<= 8
        DataSize = DataSize Or frmMain.SerialPort1.ReadByte()
        DataSize <<= 8
        DataSize = DataSize Or frmMain.SerialPort1.ReadByte()
        DataSize <<= 8
        DataSize = DataSize Or frmMain.SerialPort1.ReadByte()

        timeout = Now.AddSeconds(2)
        Do Until frmMain.SerialPort1.BytesToRead >= DataSize
            If Now > timeout Then
                'ERROR!
                Return False
            End If
        Loop

        ' Clearing the buffer drops the frame body and anything after it, so the caller's next
        ' exchange starts from an empty buffer.
        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        Return True

    End Function

    ''' <summary>
    ''' Decodes one run-length-encoded frame from the port into BitmapStream and shows it. A bad
    ''' start marker, bad size, stalled transfer or checksum mismatch each send 200 and return,
    ''' leaving the displayed picture untouched. TimerTick calls it after reading the command byte,
    ''' and UsingErrorCheck decides whether the 255 marker and 16-bit checksum come before the size.
    ''' </summary>
    Private Sub ReadFrame()
        Dim index As Integer = 0
        Dim DataSize As Integer = 0
        Dim RLEValue As Integer = 0
        Dim Data As Integer
        Dim Timeout As Integer = 100000
        Dim Timeout2 As Integer = 0
        Dim CheckSum1 As Integer = 0
        Dim CheckSum2 As Integer = 0
        Dim CheckSum As Integer = 0
        Dim TimeoutVal As Date

        If UsingErrorCheck = True Then
            Data = frmMain.SerialPort1.ReadByte()
            If Data <> 255 Then 'This pack has a checksum, read and verify if good
                Call SendByte(200) 'Bad Start, force new screen
                Exit Sub
            End If
            ' Checksum arrives high byte first: bytes 2 and 38 give 2 * 256 + 38 = 550.
            CheckSum1 = frmMain.SerialPort1.ReadByte()
            CheckSum1 <<= 8
            CheckSum1 = CheckSum1 Or frmMain.SerialPort1.ReadByte()
        End If

        ' Size is four bytes, most significant first. Bytes 0, 2, 88, 0 give 2 * 65536 + 88 * 256
        ' = 153600, the largest size accepted. A first byte of 128 or more shifts into the sign
        ' bit and yields a negative size, which the range check rejects.
        DataSize = frmMain.SerialPort1.ReadByte()
        DataSize <<= 8
        DataSize = DataSize Or frmMain.SerialPort1.ReadByte()
        DataSize <<= 8
        DataSize = DataSize Or frmMain.SerialPort1.ReadByte()
        DataSize <<= 8
        DataSize = DataSize Or frmMain.SerialPort1.ReadByte()

        'A frame never needs more than one two-byte run per pixel
        If DataSize < 0 OrElse DataSize > 2 * 320 * 240 Then
            Call SendByte(200) 'Bad Size, force new screen
            Exit Sub
        End If

        ' Dim Buffer(DataSize) allocates DataSize + 1 bytes; only the first DataSize are filled
        ' from the port.
        Dim Buffer(DataSize) As Byte

        ' Detects stalls rather than setting a total limit. Each time BytesToRead grows, the
        ' half-second deadline moves out, so a slow but steady transfer may take as long as it
        ' needs, and only 500 ms with no new byte aborts.
        TimeoutVal = Now.AddMilliseconds(500)
        MasterTimer = Now
        Do Until frmMain.SerialPort1.BytesToRead >= DataSize
            If frmMain.SerialPort1.BytesToRead > Timeout2 Then
                Timeout2 = frmMain.SerialPort1.BytesToRead
                TimeoutVal = Now.AddMilliseconds(500)
            Else
                If Now > TimeoutVal Then
                    'ERROR!
                    Call SendByte(200)
                    Exit Sub
                End If
            End If
        Loop

        ' Label1 reports how long the body took to arrive at the current rate.
        Dim numbersTimeSpan As TimeSpan = Now.Subtract(MasterTimer)

        Label1.Text = Math.Floor(numbersTimeSpan.TotalMilliseconds).ToString & "ms @ " & Math.Floor(frmMain.SerialPort1.BaudRate / 1000) & "kb/s"
        Dim NumBytes As Integer = 0
        ' Read may return fewer bytes than requested, so it repeats until all DataSize bytes are
        ' in Buffer.
        Do While NumBytes < DataSize
            NumBytes += frmMain.SerialPort1.Read(Buffer, NumBytes, DataSize - NumBytes)
        Loop
        If UsingErrorCheck = True Then
            'Compute Checksum
            For i As Integer = 0 To DataSize - 1
                ' Sum of the body bytes kept to 16 bits: bodies 200, 100, 250 sum to 550, while a
                ' sum of 70000 becomes 70000 - 65536 = 4464.
                CheckSum2 += Buffer(i)
            Next
            CheckSum2 = (CheckSum2 Mod 65536)
            If CheckSum2 <> CheckSum1 Then
                Call SendByte(200) 'Bad Checksum, Force New Screen
                Exit Sub
            End If
        End If

        ' Writing starts at the last byte of the stream, 54 + 230400 - 1 = 230453. Each pixel
        ' writes red, green and blue at index, index - 1 and index - 2, which puts them in the
        ' blue-green-red order of 24-bit bitmap data, and the image fills from its end backwards.
        index = (54 + 3 * 320 * 240) - 1

        Do While RLEValue < DataSize
            ' The body is pairs of run length and palette index, with CheckSum reused as the
            ' colour index. The pair 3, 7 paints three pixels with entry 7, and a run length of 0
            ' paints nothing.
            Dim RunLength As Byte = Buffer(RLEValue) : RLEValue += 1
            CheckSum = Buffer(RLEValue) : RLEValue += 1
            For x = 1 To RunLength
                If ActivePalette = 0 Then
                    BitmapStream.Seek(index, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(CheckSum).ToArgb() >> 16) And 255)
                    BitmapStream.Seek(index - 1, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(CheckSum).ToArgb() >> 8) And 255)
                    BitmapStream.Seek(index - 2, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(CheckSum).ToArgb()) And 255)
                ElseIf ActivePalette = 1 Then
                    BitmapStream.Seek(index, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(CheckSum).ToArgb() >> 16) And 255)
                    BitmapStream.Seek(index - 1, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(CheckSum).ToArgb() >> 8) And 255)
                    BitmapStream.Seek(index - 2, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(CheckSum).ToArgb()) And 255)
                ElseIf ActivePalette = 2 Then
                    BitmapStream.Seek(index, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(CheckSum).ToArgb() >> 16) And 255)
                    BitmapStream.Seek(index - 1, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(CheckSum).ToArgb() >> 8) And 255)
                    BitmapStream.Seek(index - 2, System.IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(CheckSum).ToArgb()) And 255)
                End If
                ' After 76800 pixels the index is 230453 - 230400 = 53, which is below the header,
                ' so further runs are ignored; Exit Do leaves both the For and the Do.
                index -= 3
                If index < 54 Then
                    Exit Do ' Picture is saturated
                End If
            Next
        Loop

        ' The previous frame image is disposed after the new one is shown, except for the blank
        ' image field, which is kept for reconnecting.
        Dim OldImage As System.Drawing.Image = PictureBox1.Image
        BitmapStream.Seek(0, System.IO.SeekOrigin.Begin)
        PictureBox1.Image = Image.FromStream(BitmapStream)
        ' Mirrors the loaded picture horizontally to pair with the backward fill above; changing
        ' either the fill direction or this flip changes the displayed orientation.
        PictureBox1.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        If OldImage IsNot Nothing AndAlso OldImage IsNot image Then OldImage.Dispose()
    End Sub


    ''' <summary>
    ''' A left click inside the picture goes to the instrument as a touch: command 18, then X and Y
    ''' as high and low bytes. A click at 300, 200 sends 18, 1, 44, 0, 200. Any other button toggles
    ''' between the compact picture-only window and the full borderless view.
    ''' </summary>
    Private Sub ScreenClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureBox1.MouseClick

        Dim pt As Point = Me.PictureBox1.PointToClient(Cursor.Position)

        'pt.X - x position of mouse pointer
        'pt.Y - y position of mouse pointer

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' The edges count as inside, so X = 320 or Y = 240 is still sent.
            If pt.X < 0 Or pt.X > 320 Then Exit Sub
            If pt.Y < 0 Or pt.Y > 240 Then Exit Sub

            ' Pending input is cleared first so an acknowledgement cannot be confused with frame
            ' data already waiting.
            frmMain.SerialPort1.BaseStream.Flush()
            frmMain.SerialPort1.ReadExisting()

            SendByte(18) 'ESC Touch Screen define
            ' Each byte after the command waits up to a second for a one-byte reply, which is then
            ' discarded; without it the rest of the coordinate is not sent.
            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()
            SendByte(pt.X >> 8)
            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()
            SendByte(pt.X And 255)
            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()
            SendByte(pt.Y >> 8)
            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()
            ' The reply to this final byte is not waited for, so it stays buffered for TimerTick
            ' to read as a command byte.
            SendByte(pt.Y And 255)

        Else
            ' The compact view hides the toolbar and the main form and uses a fixed single border
            ' around a 322x242 client area, the picture plus one pixel each side.
            If Minimized = False Then
                Minimized = True
                Me.Size = New Size(322, 242)
                PictureBox1.Location = New Point(0, 0)
                ToolStrip1.Visible = False
                frmMain.Visible = False
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Else
                ' Restores the borderless 382x600 layout, where WndProc's dragging and FormClick's
                ' button areas apply again.
                Minimized = False
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                Me.Size = New Size(382, 600)
                PictureBox1.Location = New Point(30, 56)
                ToolStrip1.Visible = True
                frmMain.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keyboard equivalents of the on-screen buttons, sending the same command bytes FormClick
    ''' uses. The paging keys are listed with no action, so pressing them sends nothing.
    ''' </summary>
    Private Sub KeyHandler(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Left : SendByte(246)
            Case Keys.Right : SendByte(247)
            Case Keys.Up : SendByte(244)
            Case Keys.Down : SendByte(245)

            Case Keys.Enter : SendByte(248)
            Case Keys.M : SendByte(252) 'DATA
            Case Keys.Space : SendByte(251)
            Case Keys.Z : SendByte(249)
            Case Keys.A : SendByte(250)

            Case Keys.S : SendByte(254)
            Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home
        End Select
    End Sub

    ''' <summary>
    ''' Click arrives only where WndProc kept the client result, which is inside the button
    ''' rectangles. The rectangles do not overlap, so at most one command goes out per click.
    ''' </summary>
    Private Sub FormClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Dim pt As Point = Me.PointToClient(Cursor.Position)

        If pt.X > 234 And pt.X < 304 And pt.Y > 318 And pt.Y < 353 Then SendByte(249) 'F1/F2
        If pt.X > 84 And pt.X < 154 And pt.Y > 300 And pt.Y < 353 Then SendByte(251) 'PAUSE
        If pt.X > 22 And pt.X < 92 And pt.Y > 395 And pt.Y < 430 Then SendByte(250) 'DATA
        If pt.X > 22 And pt.X < 92 And pt.Y > 473 And pt.Y < 508 Then SendByte(252) 'SIGNAL
        If pt.X > 234 And pt.X < 304 And pt.Y > 550 And pt.Y < 585 Then SendByte(254) 'F3/F4
        ' ON/OFF asks for confirmation through Shutdown instead of sending a byte directly.
        If pt.X > 84 And pt.X < 154 And pt.Y > 550 And pt.Y < 585 Then Shutdown() 'ON/OFF

        If pt.X > 160 And pt.X < 225 And pt.Y > 420 And pt.Y < 485 Then SendByte(248) 'ENTER
        If pt.X > 160 And pt.X < 225 And pt.Y > 370 And pt.Y < 420 Then SendByte(244) 'UP
        If pt.X > 160 And pt.X < 225 And pt.Y > 485 And pt.Y < 535 Then SendByte(245) 'DOWN
        If pt.X > 110 And pt.X < 160 And pt.Y > 420 And pt.Y < 485 Then SendByte(246) 'LEFT
        If pt.X > 225 And pt.X < 275 And pt.Y > 420 And pt.Y < 485 Then SendByte(247) 'RIGHT

    End Sub

    Private Sub ForceUpdateBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ForceUpdateBtn.Click
        ' Byte 200 is the same request ReadFrame sends after a bad frame.
        Call SendByte(200)
    End Sub

    ''' <summary>
    ''' The button caption doubles as the connection state. Disconnecting sends 4 and clears the
    ''' picture without disposing the frame it showed. Connecting sends 3, restores the blank image
    ''' and sends 200, without the reply handshake Load waits for.
    ''' </summary>
    Private Sub DisconnectBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisconnectBtn.Click

        If DisconnectBtn.Text = "Disconnect" Then
            Call SendByte(4)
            PictureBox1.Image = Nothing
            DisconnectBtn.Text = "Connect"
        Else
            Call SendByte(3)
            Try
                PictureBox1.Image = image
            Catch
            End Try
            DisconnectBtn.Text = "Disconnect"
            Call SendByte(200)
        End If
    End Sub

    ''' <summary>
    ''' The default button is No. After Yes, command 1 must be acknowledged within a second. Then
    ''' 255 follows and the form closes, which also sends 4 through FormClosing; without the
    ''' acknowledgement the form stays open.
    ''' </summary>
    Private Sub Shutdown()
        Dim Result As Integer
        Result = MessageBox.Show("Once shut down the instrument CANNOT be restarted remotely. Are you sure you want to shut down the instrument?", "Confirm Shutdown", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        If Result = DialogResult.Yes Then
            Call SendByte(1)
            'Wait for ACK
            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            Call SendByte(255)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Every outgoing byte goes through here. A failed write or flush marks the port as failed and
    ''' closes the form, but the exception is not passed on, so callers continue with their next
    ''' steps.
    ''' </summary>
    Private Sub SendByte(ByVal data As Byte)
        Dim Buffer(0) As Byte

        Buffer(0) = data
        Try
            frmMain.SerialPort1.Write(Buffer, 0, 1)
            frmMain.SerialPort1.BaseStream.Flush()
        Catch
            COMErrorFlag = True
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Busy-waits on the calling thread until at least the given number of bytes is buffered. It
    ''' consumes nothing, so callers read or discard the reply themselves, and the form handles no
    ''' input or painting while it waits.
    ''' </summary>
    Private Function WaitForBytesWithTimeout(ByVal bytes As Integer, ByVal msTimeout As Integer) As Boolean
        'Wait for x bytes on the buffer
        Dim timeout As Date = Now.AddMilliseconds(msTimeout)
        Do Until frmMain.SerialPort1.BytesToRead >= bytes 'Get ACK
            If Now > timeout Then
                Return False
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Writes the fixed 54-byte header at the start of BitmapStream. ReadFrame relies on pixel data
    ''' starting at offset 54 with 3 bytes per pixel for 320x240 pixels, so the header must match
    ''' that layout.
    ''' </summary>
    Private Sub BuildBitmapHeader()
        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        BitmapStream.WriteByte(66) 'B
        BitmapStream.WriteByte(77) 'M
        BitmapStream.WriteByte(54) 'Size
        BitmapStream.WriteByte(132)
        BitmapStream.WriteByte(3)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(54)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(40)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(64)
        BitmapStream.WriteByte(1)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(240)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(1)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(24)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(132)
        BitmapStream.WriteByte(3)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
        BitmapStream.WriteByte(0)
    End Sub

    ''' <summary>
    ''' Reads 256 red, green, blue triplets, 768 bytes in all, from the port into the selected
    ''' palette at full opacity. Each ReadByte waits up to the port's read timeout. num is compared
    ''' as a number, so a value outside 1 to 5 reads the bytes and stores nothing.
    ''' </summary>
    Private Sub LoadPalette(ByVal num As Object)
        Dim red, green, blue As Integer
        For i As Integer = 0 To 255
            red = frmMain.SerialPort1.ReadByte()
            green = frmMain.SerialPort1.ReadByte()
            blue = frmMain.SerialPort1.ReadByte()
            If num = 1 Then Palette1(i) = Color.FromArgb(255, red, green, blue)
            If num = 2 Then Palette2(i) = Color.FromArgb(255, red, green, blue)
            If num = 3 Then Palette3(i) = Color.FromArgb(255, red, green, blue)
            If num = 4 Then Palette4(i) = Color.FromArgb(255, red, green, blue)
            If num = 5 Then Palette5(i) = Color.FromArgb(255, red, green, blue)
        Next
    End Sub

    ''' <summary>
    ''' Fills the default palette and copies it into Palette1 to Palette5, so a frame decoded with
    ''' palette 1 or 2 before any download uses these defaults.
    ''' </summary>
    Private Sub BuildPalette()
        'INPUT SCREEN COMMON COLORS
        Palette(0) = Color.FromArgb(255, 0, 0, 0)
        Palette(1) = Color.FromArgb(255, 255, 0, 0)
        Palette(2) = Color.FromArgb(255, 255, 255, 0)
        Palette(3) = Color.FromArgb(255, 0, 255, 0)
        Palette(4) = Color.FromArgb(255, 0, 255, 255)
        Palette(5) = Color.FromArgb(255, 0, 0, 255)
        Palette(6) = Color.FromArgb(255, 255, 0, 255)
        Palette(7) = Color.FromArgb(255, 255, 255, 255)
        'INPUT DISABLED COLORS
        Palette(8) = Color.FromArgb(255, 224, 0, 0)
        Palette(9) = Color.FromArgb(255, 192, 0, 0)
        Palette(10) = Color.FromArgb(255, 192, 192, 0)
        Palette(11) = Color.FromArgb(255, 0, 192, 0)
        Palette(12) = Color.FromArgb(255, 0, 192, 192)
        Palette(13) = Color.FromArgb(255, 0, 0, 192)
        Palette(14) = Color.FromArgb(255, 192, 0, 192)
        Palette(15) = Color.FromArgb(255, 255, 128, 0)

        'INPUT 16-31 PALLETE
        Palette(16) = Color.FromArgb(255, 0, 0, 0) 'COLOR 1
        Palette(17) = Color.FromArgb(255, 17, 17, 17)
        Palette(18) = Color.FromArgb(255, 34, 34, 34)
        Palette(19) = Color.FromArgb(255, 51, 51, 51)
        Palette(20) = Color.FromArgb(255, 68, 68, 68)
        Palette(21) = Color.FromArgb(255, 85, 85, 85)
        Palette(22) = Color.FromArgb(255, 102, 102, 102)
        Palette(23) = Color.FromArgb(255, 119, 119, 119)
        Palette(24) = Color.FromArgb(255, 136, 136, 136)
        Palette(25) = Color.FromArgb(255, 153, 153, 153)
        Palette(26) = Color.FromArgb(255, 170, 170, 170)
        Palette(27) = Color.FromArgb(255, 187, 187, 187)
        Palette(28) = Color.FromArgb(255, 204, 204, 204)
        Palette(29) = Color.FromArgb(255, 221, 221, 221)
        Palette(30) = Color.FromArgb(255, 238, 238, 238)
        Palette(31) = Color.FromArgb(255, 255, 255, 255)

        'INPUT 32-55 PALETTE
        Palette(32) = Color.FromArgb(255, 0, 0, 255) 'COLOR 2
        Palette(33) = Color.FromArgb(255, 68, 0, 255)
        Palette(34) = Color.FromArgb(255, 119, 0, 255)
        Palette(35) = Color.FromArgb(255, 187, 0, 255)
        Palette(36) = Color.FromArgb(255, 255, 0, 255)
        Palette(37) = Color.FromArgb(255, 255, 0, 0)
        Palette(38) = Color.FromArgb(255, 255, 0, 0)
        Palette(39) = Color.FromArgb(255, 255, 0, 0)
        Palette(40) = Color.FromArgb(255, 255, 0, 0)
        Palette(41) = Color.FromArgb(255, 255, 68, 0)
        Palette(42) = Color.FromArgb(255, 255, 119, 0)
        Palette(43) = Color.FromArgb(255, 255, 187, 0)
        Palette(44) = Color.FromArgb(255, 255, 255, 0)
        Palette(45) = Color.FromArgb(255, 187, 255, 0)
        Palette(46) = Color.FromArgb(255, 119, 255, 0)
        Palette(47) = Color.FromArgb(255, 68, 255, 0)
        Palette(48) = Color.FromArgb(255, 0, 255, 0)
        Palette(49) = Color.FromArgb(255, 0, 255, 68)
        Palette(50) = Color.FromArgb(255, 0, 255, 119)
        Palette(51) = Color.FromArgb(255, 0, 255, 187)
        Palette(52) = Color.FromArgb(255, 0, 255, 255)
        Palette(53) = Color.FromArgb(255, 0, 187, 255)
        Palette(54) = Color.FromArgb(255, 0, 119, 255)
        Palette(55) = Color.FromArgb(255, 0, 68, 255)

        'INPUT 56-79 PALETTE
        Palette(56) = Color.FromArgb(255, 119, 119, 255) 'COLOR 3
        Palette(57) = Color.FromArgb(255, 153, 119, 255)
        Palette(58) = Color.FromArgb(255, 187, 119, 255)
        Palette(59) = Color.FromArgb(255, 221, 119, 255)
        Palette(60) = Color.FromArgb(255, 255, 119, 255)
        Palette(61) = Color.FromArgb(255, 255, 119, 221)
        Palette(62) = Color.FromArgb(255, 255, 119, 187)
        Palette(63) = Color.FromArgb(255, 255, 119, 153)
        Palette(64) = Color.FromArgb(255, 255, 119, 119)
        Palette(65) = Color.FromArgb(255, 255, 153, 119)
        Palette(66) = Color.FromArgb(255, 255, 187, 119)
        Palette(67) = Color.FromArgb(255, 255, 221, 119)
        Palette(68) = Color.FromArgb(255, 255, 255, 119)
        Palette(69) = Color.FromArgb(255, 221, 255, 119)
        Palette(70) = Color.FromArgb(255, 187, 255, 119)
        Palette(71) = Color.FromArgb(255, 153, 255, 119)
        Palette(72) = Color.FromArgb(255, 119, 255, 119)
        Palette(73) = Color.FromArgb(255, 119, 255, 153)
        Palette(74) = Color.FromArgb(255, 119, 255, 187)
        Palette(75) = Color.FromArgb(255, 119, 255, 221)
        Palette(76) = Color.FromArgb(255, 119, 255, 255)
        Palette(77) = Color.FromArgb(255, 119, 221, 255)
        Palette(78) = Color.FromArgb(255, 119, 187, 255)
        Palette(79) = Color.FromArgb(255, 119, 153, 255)

        'REEXPAND FURTHER...
        Palette(80) = Color.FromArgb(255, 187, 187, 255) 'COLOR 4
        Palette(81) = Color.FromArgb(255, 204, 187, 255)
        Palette(82) = Color.FromArgb(255, 221, 187, 255)
        Palette(83) = Color.FromArgb(255, 238, 187, 255)
        Palette(84) = Color.FromArgb(255, 255, 187, 255)
        Palette(85) = Color.FromArgb(255, 255, 187, 238)
        Palette(86) = Color.FromArgb(255, 255, 187, 221)
        Palette(87) = Color.FromArgb(255, 255, 187, 204)
        Palette(88) = Color.FromArgb(255, 255, 187, 187)
        Palette(89) = Color.FromArgb(255, 255, 204, 187)
        Palette(90) = Color.FromArgb(255, 255, 221, 187)
        Palette(91) = Color.FromArgb(255, 255, 238, 187)
        Palette(92) = Color.FromArgb(255, 255, 255, 187)
        Palette(93) = Color.FromArgb(255, 238, 255, 187)
        Palette(94) = Color.FromArgb(255, 221, 255, 187)
        Palette(95) = Color.FromArgb(255, 204, 255, 187)
        Palette(96) = Color.FromArgb(255, 187, 255, 187)
        Palette(97) = Color.FromArgb(255, 187, 255, 204)
        Palette(98) = Color.FromArgb(255, 187, 255, 221)
        Palette(99) = Color.FromArgb(255, 187, 255, 238)
        Palette(100) = Color.FromArgb(255, 187, 255, 255)
        Palette(101) = Color.FromArgb(255, 187, 238, 255)
        Palette(102) = Color.FromArgb(255, 187, 221, 255)
        Palette(103) = Color.FromArgb(255, 187, 204, 255)

        'REEXPAND FURTHER...
        Palette(104) = Color.FromArgb(255, 0, 0, 119)
        Palette(105) = Color.FromArgb(255, 17, 0, 119)
        Palette(106) = Color.FromArgb(255, 51, 0, 119)
        Palette(107) = Color.FromArgb(255, 85, 0, 119)
        Palette(108) = Color.FromArgb(255, 119, 0, 119)
        Palette(109) = Color.FromArgb(255, 119, 0, 85)
        Palette(110) = Color.FromArgb(255, 119, 0, 51)
        Palette(111) = Color.FromArgb(255, 119, 0, 17)
        Palette(112) = Color.FromArgb(255, 119, 0, 0)
        Palette(113) = Color.FromArgb(255, 119, 17, 0)
        Palette(114) = Color.FromArgb(255, 119, 51, 0)
        Palette(115) = Color.FromArgb(255, 119, 85, 0)
        Palette(116) = Color.FromArgb(255, 119, 119, 0)
        Palette(117) = Color.FromArgb(255, 85, 119, 0)
        Palette(118) = Color.FromArgb(255, 51, 119, 0)
        Palette(119) = Color.FromArgb(255, 17, 119, 0)
        Palette(120) = Color.FromArgb(255, 0, 119, 0)
        Palette(121) = Color.FromArgb(255, 0, 119, 17)
        Palette(122) = Color.FromArgb(255, 0, 119, 51)
        Palette(123) = Color.FromArgb(255, 0, 119, 85)
        Palette(124) = Color.FromArgb(255, 0, 119, 119)
        Palette(125) = Color.FromArgb(255, 0, 85, 119)
        Palette(126) = Color.FromArgb(255, 0, 51, 119)
        Palette(127) = Color.FromArgb(255, 0, 17, 119)

        Palette(128) = Color.FromArgb(255, 51, 51, 119)
        Palette(129) = Color.FromArgb(255, 68, 51, 119)
        Palette(130) = Color.FromArgb(255, 85, 51, 119)
        Palette(131) = Color.FromArgb(255, 102, 51, 119)
        Palette(132) = Color.FromArgb(255, 119, 51, 119)
        Palette(133) = Color.FromArgb(255, 119, 51, 102)
        Palette(134) = Color.FromArgb(255, 119, 51, 85)
        Palette(135) = Color.FromArgb(255, 119, 51, 68)
        Palette(136) = Color.FromArgb(255, 119, 51, 51)
        Palette(137) = Color.FromArgb(255, 119, 68, 51)
        Palette(138) = Color.FromArgb(255, 119, 85, 51)
        Palette(139) = Color.FromArgb(255, 119, 102, 51)
        Palette(140) = Color.FromArgb(255, 119, 119, 51)
        Palette(141) = Color.FromArgb(255, 102, 119, 51)
        Palette(142) = Color.FromArgb(255, 85, 119, 51)
        Palette(143) = Color.FromArgb(255, 68, 119, 51)


        ' Red falls from 255 to 192: index 145 is 248 and each later entry subtracts 4, so index
        ' 159 is 248 - 14 * 4 = 192.
        Palette(144) = Color.FromArgb(255, 255, 0, 0)
        Palette(145) = Color.FromArgb(255, 248, 0, 0)
        Palette(146) = Color.FromArgb(255, 244, 0, 0)
        Palette(147) = Color.FromArgb(255, 240, 0, 0)
        Palette(148) = Color.FromArgb(255, 236, 0, 0)
        Palette(149) = Color.FromArgb(255, 232, 0, 0)
        Palette(150) = Color.FromArgb(255, 228, 0, 0)
        Palette(151) = Color.FromArgb(255, 224, 0, 0)

        Palette(152) = Color.FromArgb(255, 220, 0, 0)
        Palette(153) = Color.FromArgb(255, 216, 0, 0)
        Palette(154) = Color.FromArgb(255, 212, 0, 0)
        Palette(155) = Color.FromArgb(255, 208, 0, 0)
        Palette(156) = Color.FromArgb(255, 204, 0, 0)
        Palette(157) = Color.FromArgb(255, 200, 0, 0)
        Palette(158) = Color.FromArgb(255, 196, 0, 0)
        Palette(159) = Color.FromArgb(255, 192, 0, 0)

        'Fill palette 160-176 with black
        Palette(160) = Color.FromArgb(255, 0, 0, 0)
        Palette(161) = Color.FromArgb(255, 0, 0, 0)
        Palette(162) = Color.FromArgb(255, 0, 0, 0)
        Palette(163) = Color.FromArgb(255, 0, 0, 0)
        Palette(164) = Color.FromArgb(255, 0, 0, 0)
        Palette(165) = Color.FromArgb(255, 0, 0, 0)
        Palette(166) = Color.FromArgb(255, 0, 0, 0)
        Palette(167) = Color.FromArgb(255, 0, 0, 0)
        Palette(168) = Color.FromArgb(255, 0, 0, 0)
        Palette(169) = Color.FromArgb(255, 0, 0, 0)
        Palette(170) = Color.FromArgb(255, 0, 0, 0)
        Palette(171) = Color.FromArgb(255, 0, 0, 0)
        Palette(172) = Color.FromArgb(255, 0, 0, 0)
        Palette(173) = Color.FromArgb(255, 0, 0, 0)
        Palette(174) = Color.FromArgb(255, 0, 0, 0)
        Palette(175) = Color.FromArgb(255, 0, 0, 0)
        Palette(176) = Color.FromArgb(255, 0, 0, 0)

        'Fill palette 177-240 with grayscale
        Palette(177) = Color.FromArgb(255, 4, 4, 4)
        Palette(178) = Color.FromArgb(255, 8, 8, 8)
        Palette(179) = Color.FromArgb(255, 12, 12, 12)
        Palette(180) = Color.FromArgb(255, 16, 16, 16)
        Palette(181) = Color.FromArgb(255, 20, 20, 20)
        Palette(182) = Color.FromArgb(255, 24, 24, 24)
        Palette(183) = Color.FromArgb(255, 28, 28, 28)
        Palette(184) = Color.FromArgb(255, 32, 32, 32)

        Palette(185) = Color.FromArgb(255, 36, 36, 36)
        Palette(186) = Color.FromArgb(255, 40, 40, 40)
        Palette(187) = Color.FromArgb(255, 44, 44, 44)
        Palette(188) = Color.FromArgb(255, 48, 48, 48)
        Palette(189) = Color.FromArgb(255, 52, 52, 52)
        Palette(190) = Color.FromArgb(255, 56, 56, 56)
        Palette(191) = Color.FromArgb(255, 60, 60, 60)
        Palette(192) = Color.FromArgb(255, 64, 64, 64)

        Palette(193) = Color.FromArgb(255, 68, 68, 68)
        Palette(194) = Color.FromArgb(255, 72, 72, 72)
        Palette(195) = Color.FromArgb(255, 76, 76, 76)
        Palette(196) = Color.FromArgb(255, 80, 80, 80)
        Palette(197) = Color.FromArgb(255, 84, 84, 84)
        Palette(198) = Color.FromArgb(255, 88, 88, 88)
        Palette(199) = Color.FromArgb(255, 92, 92, 92)
        Palette(200) = Color.FromArgb(255, 96, 96, 96)

        Palette(201) = Color.FromArgb(255, 100, 100, 100)
        Palette(202) = Color.FromArgb(255, 104, 104, 104)
        Palette(203) = Color.FromArgb(255, 108, 108, 108)
        Palette(204) = Color.FromArgb(255, 112, 112, 112)
        Palette(205) = Color.FromArgb(255, 116, 116, 116)
        Palette(206) = Color.FromArgb(255, 120, 120, 120)
        Palette(207) = Color.FromArgb(255, 124, 124, 124)
        Palette(208) = Color.FromArgb(255, 128, 128, 128)

        Palette(209) = Color.FromArgb(255, 132, 132, 132)
        Palette(210) = Color.FromArgb(255, 136, 136, 136)
        Palette(211) = Color.FromArgb(255, 140, 140, 140)
        Palette(212) = Color.FromArgb(255, 144, 144, 144)
        Palette(213) = Color.FromArgb(255, 148, 148, 148)
        Palette(214) = Color.FromArgb(255, 152, 152, 152)
        Palette(215) = Color.FromArgb(255, 156, 156, 156)
        Palette(216) = Color.FromArgb(255, 160, 160, 160)

        Palette(217) = Color.FromArgb(255, 164, 164, 164)
        Palette(218) = Color.FromArgb(255, 168, 168, 168)
        Palette(219) = Color.FromArgb(255, 172, 172, 172)
        Palette(220) = Color.FromArgb(255, 176, 176, 176)
        Palette(221) = Color.FromArgb(255, 180, 180, 180)
        Palette(222) = Color.FromArgb(255, 184, 184, 184)
        Palette(223) = Color.FromArgb(255, 188, 188, 188)
        Palette(224) = Color.FromArgb(255, 192, 192, 192)

        Palette(225) = Color.FromArgb(255, 196, 196, 196)
        Palette(226) = Color.FromArgb(255, 200, 200, 200)
        Palette(227) = Color.FromArgb(255, 204, 204, 204)
        Palette(228) = Color.FromArgb(255, 208, 208, 208)
        Palette(229) = Color.FromArgb(255, 212, 212, 212)
        Palette(230) = Color.FromArgb(255, 216, 216, 216)
        Palette(231) = Color.FromArgb(255, 220, 220, 220)
        Palette(232) = Color.FromArgb(255, 224, 224, 224)

        Palette(233) = Color.FromArgb(255, 228, 228, 228)
        Palette(234) = Color.FromArgb(255, 232, 232, 232)
        Palette(235) = Color.FromArgb(255, 236, 236, 236)
        Palette(236) = Color.FromArgb(255, 240, 240, 240)
        Palette(237) = Color.FromArgb(255, 244, 244, 244)
        Palette(238) = Color.FromArgb(255, 248, 248, 248)
        Palette(239) = Color.FromArgb(255, 252, 252, 252)
        Palette(240) = Color.FromArgb(255, 255, 255, 255)

        'Fill palette 241-255 with white
        Palette(241) = Color.FromArgb(255, 255, 255, 255)
        Palette(242) = Color.FromArgb(255, 255, 255, 255)
        Palette(243) = Color.FromArgb(255, 255, 255, 255)
        Palette(244) = Color.FromArgb(255, 255, 255, 255)
        Palette(245) = Color.FromArgb(255, 255, 255, 255)
        Palette(246) = Color.FromArgb(255, 255, 255, 255)
        Palette(247) = Color.FromArgb(255, 255, 255, 255)
        Palette(248) = Color.FromArgb(255, 255, 255, 255)
        Palette(249) = Color.FromArgb(255, 255, 255, 255)
        Palette(250) = Color.FromArgb(255, 255, 255, 255)
        Palette(251) = Color.FromArgb(255, 255, 255, 255)
        Palette(252) = Color.FromArgb(255, 255, 255, 255)
        Palette(253) = Color.FromArgb(255, 255, 255, 255)
        Palette(254) = Color.FromArgb(255, 255, 255, 255)
        Palette(255) = Color.FromArgb(255, 255, 255, 255)

        For i As Integer = 0 To 255
            Palette1(i) = Palette(i)
            Palette2(i) = Palette(i)
            Palette3(i) = Palette(i)
            Palette4(i) = Palette(i)
            Palette5(i) = Palette(i)
        Next

    End Sub

    ''' <summary>
    ''' The timer is stopped so its tick cannot consume the instrument's replies while the rate is
    ''' renegotiated.
    ''' </summary>
    Private Sub SpeedMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedMinus.Click
        Me.Cursor = Cursors.WaitCursor
        ComTimer.Stop()
        Call ReduceSpeed()
        ComTimer.Start()
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Lowers the link rate by raising the divisor, with the rate taken as 12500000 / (divisor +
    ''' 1). At 125000 baud the divisor is 99, which falls in the over-75 band and becomes 119,
    ''' giving about 104167 baud. A divisor above 255 cannot be sent as one byte, so the click is
    ''' then ignored.
    ''' </summary>
    Private Sub ReduceSpeed()
        Dim Speed As Integer = 12500000 / frmMain.SerialPort1.BaudRate - 1

        If Speed > 100 Then
            Speed += 30
        ElseIf Speed > 75 Then
            Speed += 20
        ElseIf Speed > 50 Then
            Speed += 10
        Else
            Speed += 1
        End If
        If Speed > 255 Then Exit Sub

        Call SendByte(59) 'ESC Z
        If WaitForBytesWithTimeout(1, 1000) = False Then
            ' Without an acknowledgement the instrument kept its divisor, so the host keeps its rate.
            Exit Sub
        End If
        ' The acknowledgement is discarded before the divisor byte so the next wait sees only the
        ' new reply.
        frmMain.SerialPort1.ReadExisting()

        Call SendByte(Speed)
        If WaitForBytesWithTimeout(1, 1000) = False Then
            'Build Back up
            Speed += 5
            ' When the divisor byte goes unacknowledged, the host switches to the rate five
            ' divisor steps slower than requested and stops without a test frame.
            frmMain.SerialPort1.BaudRate = 100000000 / ((Speed + 1) * 8)
            Exit Sub
        End If
        frmMain.SerialPort1.ReadExisting()

        ' From here the host runs at the new rate, and anything half-received during the change is
        ' flushed before the test.
        frmMain.SerialPort1.BaudRate = 100000000 / ((Speed + 1) * 8)
        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        ' Byte 75 requests a test frame, which ReadFrameTest reads and discards; a second 75
        ' confirms success. On failure the host falls back to divisor + 5.
        Call SendByte(75)
        If ReadFrameTest() = True Then
            Call SendByte(75) 'ESC K ACK
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000) & "kb/s"
            ToolStrip1.Refresh()
        Else
            Speed += 5
            frmMain.SerialPort1.BaudRate = 100000000 / ((Speed + 1) * 8)
        End If

    End Sub

    ''' <summary>
    ''' Same timer handling as SpeedMinus_Click.
    ''' </summary>
    Private Sub SpeedPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedPlus.Click
        Me.Cursor = Cursors.WaitCursor
        ComTimer.Stop()
        Call IncreaseSpeed()
        ComTimer.Start()
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Raises the rate by lowering the divisor in the same bands as ReduceSpeed. At 250000 baud the
    ''' divisor is 49; it drops by 1 to 48, giving about 255102 baud. At 100000 baud the divisor is
    ''' 124; it drops by 30 to 94, giving about 131579 baud.
    ''' </summary>
    Private Sub IncreaseSpeed()
        Dim Speed As Integer = 12500000 / frmMain.SerialPort1.BaudRate - 1


        If Speed > 100 Then
            Speed -= 30
        ElseIf Speed > 75 Then
            Speed -= 20
        ElseIf Speed > 50 Then
            Speed -= 10
        Else
            Speed -= 1
        End If

        ' Same exchange as ReduceSpeed: command 59, acknowledgement, divisor byte,
        ' acknowledgement. A missing first acknowledgement leaves both sides at the old rate.
        Call SendByte(59) 'ESC Z
        If WaitForBytesWithTimeout(1, 1000) = False Then
            Exit Sub
        End If
        frmMain.SerialPort1.ReadExisting()

        Call SendByte(Speed)
        If WaitForBytesWithTimeout(1, 1000) = False Then
            'Build Back up
            Speed += 5
            ' An unacknowledged divisor leaves the host at five steps slower than the rate just
            ' requested.
            frmMain.SerialPort1.BaudRate = 100000000 / ((Speed + 1) * 8)
            Exit Sub
        End If
        frmMain.SerialPort1.ReadExisting()
        frmMain.SerialPort1.BaudRate = 100000000 / ((Speed + 1) * 8)

        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()
        ' Here the rate label changes before the test frame; a failed test then resets the rate
        ' and updates the label again.
        AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000) & "kb/s"
        ToolStrip1.Refresh()

        ' On a failed test the host falls back to divisor + 5, five steps slower than the rate
        ' just tried, and the label is refreshed to match.
        Call SendByte(75)
        If ReadFrameTest() = True Then
            Call SendByte(75) 'ESC K ACK
        Else
            Speed += 5
            frmMain.SerialPort1.BaudRate = 100000000 / ((Speed + 1) * 8)
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000) & "kb/s"
            ToolStrip1.Refresh()
        End If

    End Sub

    Private Sub ExitBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitBtn.Click
        ' Closing runs FormClosing, which sends 4 and gives control back to the main form.
        Me.Close()
    End Sub
End Class
