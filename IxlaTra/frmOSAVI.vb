Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
''' <summary>
''' Form that mirrors a remote instrument's 320×240 display over frmMain's serial port. It polls the
''' port on ComTimer and decodes run-length frames into a reusable in-memory bitmap. Key presses and
''' clicks on fixed regions of the form become single command bytes. While it is open it disables
''' frmMain and suspends frmMain's connection thread, and it gives both back when it closes. Every
''' exchange is a busy-wait on the UI thread, so a slow reply freezes the window until its timeout.
''' </summary>
Public Class frmOSAVI

    ''' <summary>
    ''' Bitmap shown before the first frame and after reconnecting. ReadFrame never disposes it,
    ''' because DisconnectBtn_Click puts it back on screen.
    ''' </summary>
    Public image As New Bitmap(320, 240, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
    ''' <summary>
    ''' Palette(256) declares 257 entries (0 to 256). BuildPalette fills 0–255, which covers every
    ''' value a color-index byte can take.
    ''' </summary>
    Private Palette(256) As Color
    Private CurrentScreen As Integer
    ''' <summary>
    ''' Set when a serial read or write fails or the startup handshake times out. It stops Load from
    ''' sending 200 and the close handler from sending 4 over a port already known to be failing.
    ''' </summary>
    Private COMErrorFlag As Boolean = False
    ''' <summary>
    ''' Time the current payload wait began in ReadFrame; the gap to the moment the payload is
    ''' complete is shown in Label1.
    ''' </summary>
    Private MasterTimer As DateTime
    Private Model As Integer
    Private Version As Integer

    Private FailCount As Integer = 0
    Private UsingErrorCheck As Boolean = False

    ''' <summary>
    ''' Holds the 54 bytes written by BuildBitmapHeader, followed by the pixel area that ReadFrame
    ''' rewrites in place. The stream is kept across frames, so pixels a short frame does not reach
    ''' keep the previous frame's colors.
    ''' </summary>
    Private BitmapStream As System.IO.MemoryStream = New IO.MemoryStream

    Public Const SCREEN_SCAN = 0
    Public Const SCREEN_EVENT = 1
    Public Const SCREEN_FILE = 2
    Public Const SCREEN_LTS = 3
    Private Minimized As Boolean = False
    ''' <summary>
    ''' Toggled by NumPad0. It only changes whether Label1 shows a period after "ms".
    ''' </summary>
    Private Ena As Boolean = True

    Private Const WM_NCHITTEST As Integer = &H84
    Private Const HTCLIENT As Integer = &H1
    Private Const HTCAPTION As Integer = &H2
    ''' <summary>
    ''' Makes the form draggable from anywhere outside the clickable button regions, and drops
    ''' message &amp;HA3 without default handling.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_NCHITTEST
                Dim p As Point
                ' The low 16 bits of LParam hold the screen X. XOR with &H8000 and subtracting
                ' &H8000 sign-extends them, so &HFFFF becomes &H7FFF − &H8000 = −1, and positions
                ' left of or above the primary screen stay negative. The next line does the same
                ' for Y from the high 16 bits.
                p.X = CInt((m.LParam.ToInt64() And &HFFFFL) Xor &H8000L) - &H8000
                p.Y = CInt(((m.LParam.ToInt64() >> 16) And &HFFFFL) Xor &H8000L) - &H8000
                p = PointToClient(p)
                ' The base hit-test runs first so its result can be inspected. Only a plain
                ' client-area answer is replaced below; any other result passes through unchanged.
                MyBase.WndProc(m)
                ' These eleven rectangles are the same ones FormClick tests. The bounds are
                ' strict, so a point exactly on an edge, such as X = 160, falls outside every
                ' rectangle and is treated as caption.
                If Not ((p.X > 234 And p.X < 304 And p.Y > 318 And p.Y < 353) Or (p.X > 84 And p.X < 154 And p.Y > 300 And p.Y < 353) Or (p.X > 22 And p.X < 92 And p.Y > 395 And p.Y < 430) Or (p.X > 22 And p.X < 92 And p.Y > 473 And p.Y < 508) Or (p.X > 234 And p.X < 304 And p.Y > 550 And p.Y < 585) Or (p.X > 84 And p.X < 154 And p.Y > 550 And p.Y < 585) Or (p.X > 160 And p.X < 225 And p.Y > 420 And p.Y < 475) Or (p.X > 160 And p.X < 225 And p.Y > 370 And p.Y < 420) Or (p.X > 160 And p.X < 225 And p.Y > 475 And p.Y < 535) Or (p.X > 110 And p.X < 160 And p.Y > 420 And p.Y < 475) Or (p.X > 225 And p.X < 275 And p.Y > 420 And p.Y < 475)) Then
                    ' Reporting a client hit as caption lets Windows move the form when the user
                    ' drags there. It also means Click reaches FormClick only from inside the
                    ' rectangles.
                    If m.Result = HTCLIENT Then m.Result = HTCAPTION
                    Exit Sub
                End If
                Exit Sub

            ' Message &HA3 is swallowed here instead of going to the base handler.
            Case &HA3
                Exit Sub
        End Select

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Startup handshake: sends 3, then reads bytes until &amp;H4F is immediately followed by
    ''' &amp;H4B, allowing one second for each byte and skipping anything else. A timeout sets
    ''' COMErrorFlag and leaves the form open without sending 200.
    ''' </summary>
    Private Sub Virtual_Instrument_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' frmMain stays disabled until the close handler re-enables it.
        frmMain.Enabled = False
        VirtualScreen.Image = image
        ' The palette and header must exist before any tick can reach ReadFrame, so both are built
        ' before ComTimer starts.
        BuildPalette()
        BuildBitmapHeader()
        ComTimer.Start()
        ' Shows the baud rate in whole thousands: 115200 becomes "115kb/s".
        AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
        ' Suspending frmMain's connection thread keeps it from reading the same port during the
        ' session. Virtual_Instrument_Close resumes it, so the two calls must stay paired.
        frmMain.ConnectionManagerThread.Suspend()
        SendByte(3)
        Do
            If Not WaitForBytesWithTimeout(1, 1000) Then
                COMErrorFlag = True
                Exit Do
            End If
            ' A byte other than &H4F restarts the search. After &H4F, a byte other than &H4B also
            ' restarts it, so the pair must arrive back to back.
            If CByte(frmMain.SerialPort1.ReadByte()) = &H4F Then
                If Not WaitForBytesWithTimeout(1, 1000) Then
                    COMErrorFlag = True
                    Exit Do
                End If
                If CByte(frmMain.SerialPort1.ReadByte()) = &H4B Then
                    Exit Do
                End If
            End If
        Loop
        ' 200 is &HC8, the same byte ForceUpdateBtn and ReadFrame's failure paths send.
        If COMErrorFlag = False Then SendByte(200)
    End Sub
    ''' <summary>
    ''' Sends 4 unless the link has already failed, then re-enables frmMain and resumes the thread
    ''' suspended in Load. This also runs when SendByte or TimerTick closes the form after an error.
    ''' </summary>
    Private Sub Virtual_Instrument_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If COMErrorFlag = False Then SendByte(4)
        frmMain.Enabled = True
        frmMain.ConnectionManagerThread.Resume()
    End Sub
    ''' <summary>
    ''' Polls the port and dispatches on the first byte. &amp;H46 followed by &amp;H52 starts a
    ''' plain frame, &amp;H47 starts a checksummed frame, and &amp;H96 is answered with &amp;H4B.
    ''' Anything else, including &amp;H46 followed by another byte, discards the whole receive
    ''' buffer.
    ''' </summary>
    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComTimer.Tick
        Try
            ' BytesToRead can throw if the port is no longer usable; the catch turns that into a
            ' close with COMErrorFlag set.
            If frmMain.SerialPort1.BytesToRead = 0 Then
                Exit Sub
            End If
            ' More than 100000 waiting bytes are dropped as too far behind to parse. The tick
            ' continues only if new bytes arrived in the meantime.
            If frmMain.SerialPort1.BytesToRead > 100000 Then
                frmMain.SerialPort1.ReadExisting()
                If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
            End If

        Catch ex As Exception
            COMErrorFlag = True
            Me.Close()
            Exit Sub
        End Try
        Dim CurrentChar As Integer = frmMain.SerialPort1.ReadByte()

        If CurrentChar = &H46 Then
            ' If the second byte of the pair doesn't arrive within one second, the tick simply
            ' ends; the lone &H46 has already been consumed.
            If Not WaitForBytesWithTimeout(1, 1000) Then
                Exit Sub
            End If
            CurrentChar = frmMain.SerialPort1.ReadByte()
            If CurrentChar = &H52 Then
                UsingErrorCheck = False
                ' ComTimer is stopped while ReadFrame blocks so no tick runs against a half-read
                ' frame, and it is restarted afterwards.
                ComTimer.Stop()
                Me.Cursor = Cursors.WaitCursor
                ReadFrame()
                Me.Cursor = Cursors.Arrow
                ComTimer.Start()
            Else
                frmMain.SerialPort1.ReadExisting()
            End If
        ElseIf CurrentChar = &H47 Then
            ' ReadFrame reads UsingErrorCheck to decide whether to expect the &HFF marker and
            ' 16-bit checksum. It is cleared after the frame so later frames don't inherit it.
            UsingErrorCheck = True
            ComTimer.Stop()
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            ComTimer.Start()
            UsingErrorCheck = False
        ElseIf CurrentChar = &H96 Then
            ' &H4B is sent back and flushed at once.
            SendByte(&H4B)
            frmMain.SerialPort1.BaseStream.Flush()
        Else
            frmMain.SerialPort1.ReadExisting()
        End If
    End Sub
    ''' <summary>
    ''' Used by the speed changers to confirm a frame arrives at the new baud rate. It waits up to 3
    ''' s for six bytes, skips a fixed number of header bytes, and reads a 4-byte size. It then
    ''' waits up to 3 s more for that many bytes and discards everything buffered; the frame's
    ''' content is never checked.
    ''' </summary>
    Private Function ReadFrameTest() As Boolean
        Dim Size As Integer
        Dim Index As Integer
        Dim Timeout As DateTime = Now.AddSeconds(3)

        'wait for header
        Do Until frmMain.SerialPort1.BytesToRead >= 6
            If DateTime.Compare(Now, Timeout) > 0 Then
                Return (False)
            End If
        Loop

        ' The first header byte decides how many more to skip before the size: one more if it is
        ' &H46, three more for any other value.
        If frmMain.SerialPort1.ReadByte() = &H46 Then
            frmMain.SerialPort1.ReadByte()
        Else
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
        End If
        'get size
        Size = frmMain.SerialPort1.ReadByte
        ' The size is four bytes, most significant first. Bytes 0, 1, 2 and &H58 give
        ' (1<<16)|(2<<8)|&H58 = 65536 + 512 + 88 = 66136.
        Size = Size << 8
        Size = Size Or frmMain.SerialPort1.ReadByte
        Size = Size << 8
        Size = Size Or frmMain.SerialPort1.ReadByte
        Size = Size << 8
        Size = Size Or frmMain.SerialPort1.ReadByte

        'wait for full packet
        Timeout = Now.AddSeconds(3)
        ' The 3-second window restarts here, so the whole test can take up to about 6 s.
        Do Until frmMain.SerialPort1.BytesToRead >= Size
            If DateTime.Compare(Now, Timeout) > 0 Then
                Return (False)
            End If
        Loop

        ' The received frame is thrown away; only its arrival within the timeout matters.
        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        Return (True)
    End Function
    ''' <summary>
    ''' Keys map to the same command bytes as the on-form regions; for example, Enter and the region
    ''' X 160–225, Y 420–475 both send &amp;HF8. NumPad0 only toggles Ena. PageDown, PageUp, End and
    ''' Home fall into an empty case and send nothing.
    ''' </summary>
    Private Sub KeyHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Left
                SendByte(&HF6)
            Case Keys.Right
                SendByte(&HF7)
            Case Keys.Up
                SendByte(&HF4)
            Case Keys.Down
                SendByte(&HF5)
            Case Keys.Enter
                SendByte(&HF8)
            Case Keys.M
                SendByte(&HFC)
            Case Keys.Space
                SendByte(&HFB)
            Case Keys.Z
                SendByte(&HF9)
            Case Keys.A
                SendByte(&HFA)
            Case Keys.NumPad0
                Ena = Not (Ena)
            Case Keys.PageDown, Keys.PageUp, Keys.End, Keys.Home
        End Select

    End Sub
    ''' <summary>
    ''' Reads one frame after TimerTick has consumed its start byte or bytes. The layout is an
    ''' optional &amp;HFF marker with a 16-bit big-endian checksum, then a 32-bit big-endian payload
    ''' length, then the payload as (run length, palette index) byte pairs. Any framing, timeout or
    ''' checksum failure sends &amp;HC8 and returns, leaving the displayed image unchanged.
    ''' </summary>
    Private Sub ReadFrame()
        Dim Elapsed As TimeSpan
        Dim LineValue As Integer = 0
        Dim BytePos As Integer = 0
        Dim MinToRead As Integer = 0
        Dim Offset As Integer = 0
        Dim LoopCount As Integer = 0

        Dim Size As Integer = 0
        Dim Index As Integer = 0
        Dim Count As Integer = 0
        Dim ColorIndex As Integer = 0
        Dim MaxSize As Integer = 0
        Dim Timeout As DateTime


        ' These reads use the port's own read timeout, not the local busy-wait timeouts.
        If UsingErrorCheck Then
            If frmMain.SerialPort1.ReadByte() <> &HFF Then
                SendByte(&HC8)
                Exit Sub
            End If
            ' This checksum is compared after the payload is read. The high byte comes first, so
            ' &H01 then &H2C gives 300.
            MinToRead = frmMain.SerialPort1.ReadByte()
            MinToRead = MinToRead << 8
            MinToRead = MinToRead Or frmMain.SerialPort1.ReadByte()
        End If

        'get size
        Size = frmMain.SerialPort1.ReadByte
        ' Same big-endian assembly as in ReadFrameTest. A first byte of &H80 or more sets the sign
        ' bit, making Size negative, and that is rejected just below.
        Size = Size << 8
        Size = Size Or frmMain.SerialPort1.ReadByte
        Size = Size << 8
        Size = Size Or frmMain.SerialPort1.ReadByte
        Size = Size << 8
        Size = Size Or frmMain.SerialPort1.ReadByte
        If Size < 0 Then
            SendByte(&HC8)
            Exit Sub
        End If

        ' The 500 ms limit is a stall timer, not a total limit. It is pushed forward whenever the
        ' buffered count rises above its previous peak. A large frame arriving steadily can
        ' therefore take any time, while 500 ms with no new bytes aborts.
        Timeout = Now.AddMilliseconds(500)
        MasterTimer = Now
        'wait for full packet
        Do Until frmMain.SerialPort1.BytesToRead >= Size
            ' MaxSize starts at 0, so the first bytes seen always restart the timer.
            If frmMain.SerialPort1.BytesToRead > MaxSize Then
                MaxSize = frmMain.SerialPort1.BytesToRead
                Timeout = Now.AddMilliseconds(500)
            Else
                If DateTime.Compare(Now, Timeout) > 0 Then
                    SendByte(&HC8)
                    Exit Sub
                End If
            End If
        Loop
        ' Elapsed covers only the wait for the payload, from the start of waiting until all Size
        ' bytes are buffered.
        Elapsed = Now.Subtract(MasterTimer)
        ' DataBuffer(Size) has Size + 1 elements; only the first Size are filled.
        Dim DataBuffer(Size) As Byte
        ' The two label texts differ only in the period after "ms", a visible marker of the Ena
        ' toggle.
        If Ena Then
            Label1.Text = Math.Floor(Elapsed.TotalMilliseconds).ToString + "ms. @ " + Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
        Else
            Label1.Text = Math.Floor(Elapsed.TotalMilliseconds).ToString + "ms @ " + Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
        End If
        Dim NumBytes As Integer = 0
        ' SerialPort.Read may return fewer bytes than requested, so it is repeated at the growing
        ' offset until Size bytes have been copied.
        Do While NumBytes < Size
            NumBytes += frmMain.SerialPort1.Read(DataBuffer, NumBytes, Size - NumBytes)
        Loop
        If UsingErrorCheck Then
            ' The checksum is the plain sum of the payload bytes modulo 65536. Bytes 200, 100 and
            ' 4 sum to 304, which must equal MinToRead.
            For i = 0 To Size - 1
                Count += DataBuffer(i)
            Next
            Count = Count Mod 65536
            If Count <> MinToRead Then
                SendByte(&HC8)
                Exit Sub
            End If
        End If

        'process data
        LineValue = 230453
        ' LineValue starts at 230453 = 54 + 320 × 240 × 3 − 1, the last byte of a 320×240
        ' three-byte-per-pixel area after the 54-byte header. It moves back three bytes per pixel.
        ' On the first frame, seeking past the stream's end and writing extends it to 230454
        ' bytes, zero-filling the gap.
        Do Until Index >= Size
            ' Each pair is a run length followed by a palette index. A run length of 0 paints
            ' nothing, and an index byte can't exceed 255, the last palette entry filled.
            Count = DataBuffer(Index)
            Index += 1
            ColorIndex = DataBuffer(Index)
            Index += 1
            For i = 1 To Count
                ' Red goes to LineValue, green to LineValue − 1 and blue to LineValue − 2, so each
                ' pixel is stored blue, green, red at increasing offsets. Because filling runs
                ' backwards, the first pixel received lands at the end of the pixel area.
                BitmapStream.Seek(LineValue, IO.SeekOrigin.Begin)
                BitmapStream.WriteByte((Palette(ColorIndex).ToArgb >> 16) And &HFF)
                BitmapStream.Seek(LineValue - 1, IO.SeekOrigin.Begin)
                BitmapStream.WriteByte((Palette(ColorIndex).ToArgb >> 8) And &HFF)
                BitmapStream.Seek(LineValue - 2, IO.SeekOrigin.Begin)
                BitmapStream.WriteByte(Palette(ColorIndex).ToArgb And &HFF)
                LineValue -= 3
                ' After the pixel at offsets 54–56, LineValue drops to 51. Decoding therefore
                ' stops once 76800 pixels are written, however much payload remains, and the
                ' header is never overwritten.
                If LineValue < 54 Then

                    Exit Do

                End If
            Next
        Loop
        ' Image.FromStream parses the header and pixels starting from offset 0.
        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        Dim OldImage As System.Drawing.Image = VirtualScreen.Image
        VirtualScreen.Image = Image.FromStream(BitmapStream)
        ' The backward fill reverses pixel order within rows as well as between them; this
        ' horizontal flip undoes the within-row part.
        VirtualScreen.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        ' The replaced frame is disposed unless it is the shared image field, which must survive
        ' for reconnects.
        If OldImage IsNot Nothing AndAlso OldImage IsNot image Then OldImage.Dispose()
    End Sub
    ''' <summary>
    ''' A left click sends the click position on the 320×240 screen, and a right click toggles a
    ''' compact mode. The position is taken from Cursor.Position relative to VirtualScreen for both
    ''' click sources, so a click on PictureBox1 is measured in VirtualScreen's coordinates.
    ''' </summary>
    Private Sub ScreenClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VirtualScreen.MouseClick, PictureBox1.MouseClick
        Dim CurrentPos As Point
        CurrentPos = VirtualScreen.PointToClient(Cursor.Position)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' The bounds are inclusive, so X = 320 or Y = 240 still passes.
            If (CurrentPos.X < 0 Or CurrentPos.X > 320) Or (CurrentPos.Y < 0 Or CurrentPos.Y > 240) Then
                Exit Sub
            End If

            ' Pending input is discarded so the replies waited for below are not confused with
            ' stale bytes.
            frmMain.SerialPort1.BaseStream.Flush()
            frmMain.SerialPort1.ReadExisting()

            ' Sequence: &H12, then X high byte, X low byte, Y high byte and Y low byte. Each of
            ' the first four waits up to one second for a reply, which is then discarded, and a
            ' timeout abandons the rest. The last byte is sent without waiting. For example, X =
            ' 300 sends 1 then 44.
            SendByte(&H12)
            If WaitForBytesWithTimeout(1, 1000) = False Then
                Exit Sub
            End If
            frmMain.SerialPort1.ReadExisting()

            SendByte(CurrentPos.X >> 8)
            If WaitForBytesWithTimeout(1, 1000) = False Then
                Exit Sub
            End If
            frmMain.SerialPort1.ReadExisting()

            SendByte(CurrentPos.X And &HFF)
            If WaitForBytesWithTimeout(1, 1000) = False Then
                Exit Sub
            End If
            frmMain.SerialPort1.ReadExisting()

            SendByte(CurrentPos.Y >> 8)
            If WaitForBytesWithTimeout(1, 1000) = False Then
                Exit Sub
            End If
            frmMain.SerialPort1.ReadExisting()

            SendByte(CurrentPos.Y And &HFF)

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' Compact mode shrinks the form to 322×242 around the screen alone, hides PictureBox1
            ' and frmMain, and gives the form a fixed border. The next right click restores the
            ' 380×600 borderless layout with the screen at (30, 58).
            If Minimized = False Then
                Minimized = True
                Me.Size = New Drawing.Size(322, 242)
                VirtualScreen.Location = New Point(0, 0)
                PictureBox1.Visible = False
                frmMain.Visible = False
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

            Else
                Minimized = False
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                Me.Size = New Drawing.Size(380, 600)
                VirtualScreen.Location = New Point(30, 58)
                PictureBox1.Visible = True
                frmMain.Visible = True

            End If
        End If
    End Sub
    ''' <summary>
    ''' Each button region sends one command byte, except the region at X 84–154, Y 550–585, which
    ''' asks to shut the instrument down. The strict bounds keep the regions from sharing any point,
    ''' so one click sends at most one byte.
    ''' </summary>
    Private Sub FormClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim CurrentPos As Point = Me.PointToClient(Cursor.Position)

        If CurrentPos.X > 234 And CurrentPos.X < 304 And CurrentPos.Y > 318 And CurrentPos.Y < 353 Then
            SendByte(&HF9)
        End If
        If CurrentPos.X > 84 And CurrentPos.X < 154 And CurrentPos.Y > 300 And CurrentPos.Y < 353 Then
            SendByte(&HFB)
        End If
        If CurrentPos.X > 22 And CurrentPos.X < 92 And CurrentPos.Y > 395 And CurrentPos.Y < 430 Then
            SendByte(&HFA)
        End If
        If CurrentPos.X > 22 And CurrentPos.X < 92 And CurrentPos.Y > 473 And CurrentPos.Y < 508 Then
            SendByte(&HFC)
        End If
        If CurrentPos.X > 234 And CurrentPos.X < 304 And CurrentPos.Y > 550 And CurrentPos.Y < 585 Then
            SendByte(&HFE)
        End If
        If CurrentPos.X > 84 And CurrentPos.X < 154 And CurrentPos.Y > 550 And CurrentPos.Y < 585 Then
            Shutdown()
        End If
        If CurrentPos.X > 160 And CurrentPos.X < 225 And CurrentPos.Y > 420 And CurrentPos.Y < 475 Then
            SendByte(&HF8)
        End If
        If CurrentPos.X > 160 And CurrentPos.X < 225 And CurrentPos.Y > 370 And CurrentPos.Y < 420 Then
            SendByte(&HF4)
        End If
        If CurrentPos.X > 160 And CurrentPos.X < 225 And CurrentPos.Y > 475 And CurrentPos.Y < 535 Then
            SendByte(&HF5)
        End If
        If CurrentPos.X > 110 And CurrentPos.X < 160 And CurrentPos.Y > 420 And CurrentPos.Y < 475 Then
            SendByte(&HF6)
        End If
        If CurrentPos.X > 225 And CurrentPos.X < 275 And CurrentPos.Y > 420 And CurrentPos.Y < 475 Then
            SendByte(&HF7)
        End If


    End Sub
    ''' <summary>
    ''' Sends &amp;HC8, the same byte ReadFrame sends after a failed frame.
    ''' </summary>
    Private Sub ForceUpdateBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ForceUpdateBtn.Click
        SendByte(&HC8)

    End Sub
    ''' <summary>
    ''' The button's own text holds the connection state. "Disconnect" sends 4 and blanks the
    ''' screen; anything else sends 3, restores the shared bitmap and sends &amp;HC8. Unlike Load,
    ''' reconnecting doesn't wait for a handshake reply.
    ''' </summary>
    Private Sub DisconnectBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisconnectBtn.Click

        If DisconnectBtn.Text = "Disconnect" Then
            SendByte(4)
            VirtualScreen.Image = Nothing
            DisconnectBtn.Text = "Connect"
        Else
            SendByte(3)
            Try
                VirtualScreen.Image = image
            Catch
            End Try
            DisconnectBtn.Text = "Disconnect"
            SendByte(&HC8)
        End If


    End Sub
    ''' <summary>
    ''' The default button is No. After sending 1, it waits one second for any reply, and only then
    ''' sends 255 and closes. On timeout nothing else happens and the form stays open.
    ''' </summary>
    Private Sub Shutdown()
        If MessageBox.Show("Once shut down the instrument CANNOT be restarted remotely. Are you sure you want to shut down the instrument?", "Confirm Shutdown", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes = True Then
            SendByte(1)

            If WaitForBytesWithTimeout(1, 1000) = False Then

            Else
                SendByte(255)
                Me.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every outgoing byte goes through here. A failed write sets COMErrorFlag before closing, so
    ''' the close handler skips its own SendByte(4) and doesn't write to the same port again.
    ''' </summary>
    Private Sub SendByte(ByVal data As Byte)
        Dim disposeText(1) As Byte
        disposeText(0) = data
        Try
            frmMain.SerialPort1.Write(disposeText, 0, 1)
            frmMain.SerialPort1.BaseStream.Flush()

        Catch ex As Exception
            COMErrorFlag = True
            Me.Close()
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Busy-waits on the UI thread until at least the given number of bytes is buffered or the
    ''' timeout passes, returning False on timeout. It reads nothing, so callers still have to
    ''' consume or discard the bytes.
    ''' </summary>
    Private Function WaitForBytesWithTimeout(ByVal bytes As Integer, ByVal msTimeout As Integer) As Boolean
        Dim Timeout As DateTime = Now.AddMilliseconds(msTimeout)

        Do Until frmMain.SerialPort1.BytesToRead >= bytes
            If DateTime.Compare(Now, Timeout) > 0 Then
                Return (False)
            End If
        Loop

        Return (True)
    End Function
    ''' <summary>
    ''' Writes the 54 fixed bytes that precede the pixel area, starting at offset 0. ReadFrame never
    ''' writes below offset 54, so this header is written once at load and stays intact for every
    ''' frame.
    ''' </summary>
    Private Sub BuildBitmapHeader()
        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        BitmapStream.WriteByte(&H42)
        BitmapStream.WriteByte(&H4D)
        BitmapStream.WriteByte(&H36)
        BitmapStream.WriteByte(&H84)
        BitmapStream.WriteByte(&H3)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H36)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H28)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H40)
        BitmapStream.WriteByte(&H1)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&HF0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H1)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H18)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H84)
        BitmapStream.WriteByte(&H3)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

    End Sub
    ''' <summary>
    ''' Fixed 256-entry color table, indexed by the palette byte of each run, with every entry fully
    ''' opaque. Entries 0–15 are basic colors, 16–31 and 177–239 are grey ramps, 32–159 are hue
    ''' ramps at several brightness levels, 160–176 are black and 240–255 are white.
    ''' </summary>
    Private Sub BuildPalette()
        Palette(0) = Color.FromArgb(255, 0, 0, 0)
        Palette(1) = Color.FromArgb(255, 255, 0, 0)
        Palette(2) = Color.FromArgb(255, 255, 255, 0)
        Palette(3) = Color.FromArgb(255, 0, 255, 0)
        Palette(4) = Color.FromArgb(255, 0, 255, 255)
        Palette(5) = Color.FromArgb(255, 0, 0, 255)
        Palette(6) = Color.FromArgb(255, 255, 0, 255)
        Palette(7) = Color.FromArgb(255, 255, 255, 255)
        Palette(8) = Color.FromArgb(255, 224, 0, 0)
        Palette(9) = Color.FromArgb(255, 192, 0, 0)
        Palette(10) = Color.FromArgb(255, 192, 192, 0)
        Palette(11) = Color.FromArgb(255, 0, 192, 0)
        Palette(12) = Color.FromArgb(255, 0, 192, 192)
        Palette(13) = Color.FromArgb(255, 0, 0, 192)
        Palette(14) = Color.FromArgb(255, 192, 0, 192)
        Palette(15) = Color.FromArgb(255, 255, 128, 0)
        Palette(16) = Color.FromArgb(255, 0, 0, 0)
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
        Palette(32) = Color.FromArgb(255, 0, 0, 255)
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
        Palette(56) = Color.FromArgb(255, 119, 119, 255)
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
        Palette(80) = Color.FromArgb(255, 187, 187, 255)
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
        Palette(144) = Color.FromArgb(255, 51, 119, 51)
        Palette(145) = Color.FromArgb(255, 51, 119, 68)
        Palette(146) = Color.FromArgb(255, 51, 119, 85)
        Palette(147) = Color.FromArgb(255, 51, 119, 102)
        Palette(148) = Color.FromArgb(255, 51, 119, 119)
        Palette(149) = Color.FromArgb(255, 51, 102, 119)
        Palette(150) = Color.FromArgb(255, 51, 85, 119)
        Palette(151) = Color.FromArgb(255, 51, 68, 119)
        Palette(152) = Color.FromArgb(255, 68, 85, 119)
        Palette(153) = Color.FromArgb(255, 85, 85, 119)
        Palette(154) = Color.FromArgb(255, 96, 85, 119)
        Palette(155) = Color.FromArgb(255, 102, 85, 119)
        Palette(156) = Color.FromArgb(255, 119, 85, 102)
        Palette(157) = Color.FromArgb(255, 119, 85, 96)
        Palette(158) = Color.FromArgb(255, 119, 85, 85)
        Palette(159) = Color.FromArgb(255, 119, 85, 85)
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
    End Sub
    Private Sub ExitBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitBtn.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' ComTimer is stopped during the exchange so TimerTick doesn't consume the reply bytes
    ''' ReduceSpeed waits for.
    ''' </summary>
    Private Sub SpeedMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedMinus.Click
        Cursor = Cursors.WaitCursor
        ComTimer.Stop()
        ReduceSpeed()
        ComTimer.Start()
        Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Lowers the baud rate one step. The divisor is derived as round(12500000 / baud − 1), and a
    ''' divisor n gives 100000000 / ((n + 1) × 8) = 12500000 / (n + 1) baud. At 115200 baud,
    ''' 12500000 / 115200 − 1 ≈ 107.5 rounds to 108; adding 30 gives 138, and the port moves to
    ''' 12500000 / 139 ≈ 89928 baud.
    ''' </summary>
    Private Sub ReduceSpeed()
        Dim newRate As Integer = Math.Round((12500000 / frmMain.SerialPort1.BaudRate) - 1)
        ' A divisor above 115 is left as it is, and nothing is sent.
        If newRate > 115 Then Exit Sub


        ' Larger divisors, which mean slower rates, take larger steps.
        If newRate > 100 Then
            newRate += 30
        ElseIf newRate > 75 Then
            newRate += 20
        ElseIf newRate > 50 Then
            newRate += 10
        Else
            newRate += 1
        End If

        ' Sequence: &H3B, then the new divisor, each answered by one byte within a second that is
        ' then discarded. The local port then switches and &H4B is sent; ReadFrameTest must see a
        ' frame at the new rate, and a second &H4B follows. Every failure path moves the port to
        ' the rate for newRate + 5 instead.
        SendByte(&H3B)
        If WaitForBytesWithTimeout(1, 1000) = False Then
            newRate += 5
            frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()
            Exit Sub
        End If

        frmMain.SerialPort1.ReadExisting()

        SendByte(newRate)
        If WaitForBytesWithTimeout(1, 1000) = False Then
            newRate += 5
            frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()
            Exit Sub
        End If
        frmMain.SerialPort1.ReadExisting()


        ' The port switches only after the divisor byte was answered. Bytes buffered at the old
        ' rate are discarded.
        frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        SendByte(&H4B)
        If ReadFrameTest() = True Then
            SendByte(&H4B)
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()
            Exit Sub
        Else
            ' Example: a failed test at divisor 138 leaves the port at 12500000 / 144 ≈ 86806
            ' baud.
            newRate += 5
            frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' ComTimer is stopped during the exchange so TimerTick doesn't consume the reply bytes
    ''' IncreaseSpeed waits for.
    ''' </summary>
    Private Sub SpeedPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedPlus.Click
        Cursor = Cursors.WaitCursor
        ComTimer.Stop()
        IncreaseSpeed()
        ComTimer.Start()
        Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Same exchange as ReduceSpeed in the other direction. Divisors below 10 are left alone.
    ''' </summary>
    Private Sub IncreaseSpeed()
        ' At 115200 baud the divisor is 108; minus 30 gives 78, so the target is 12500000 / 79 ≈
        ' 158228 baud.
        Dim newRate As Integer = Math.Round((12500000 / frmMain.SerialPort1.BaudRate) - 1)
        If newRate < 10 Then Exit Sub
        If newRate > 100 Then
            newRate -= 30
        ElseIf newRate > 75 Then
            newRate -= 20
        ElseIf newRate > 50 Then
            newRate -= 10
        Else
            newRate -= 1
        End If

        SendByte(&H3B)
        If WaitForBytesWithTimeout(1, 1000) = False Then
            newRate += 5
            frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()
            Exit Sub
        End If

        frmMain.SerialPort1.ReadExisting()

        SendByte(newRate)
        If WaitForBytesWithTimeout(1, 1000) = False Then
            newRate += 5
            frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()
            Exit Sub
        End If
        frmMain.SerialPort1.ReadExisting()


        frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))
        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        ' Unlike ReduceSpeed, the label shows the new rate before the test frame, so it changes
        ' again only if the test fails.
        AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
        ToolStrip1.Refresh()

        SendByte(&H4B)
        If ReadFrameTest() = True Then
            SendByte(&H4B)

            Exit Sub
        Else

            ' On failure the port drops to the rate for newRate + 5; from divisor 78 that is
            ' 12500000 / 84 ≈ 148810 baud.
            newRate += 5
            frmMain.SerialPort1.BaudRate = CInt(100000000 / ((newRate + 1) * 8))

            AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString + "kb/s"
            ToolStrip1.Refresh()

        End If
    End Sub


End Class
