' Mirrors an instrument's 240 x 320 screen, received over frmMain's serial port, and sends mouse
' clicks back to it. On load the form takes the port over by suspending frmMain's connection
' thread, switches the device into remote control mode and reads its model and version. A timer
' then polls for data. Each tick reads one command byte and either loads 768 palette bytes into
' one of six colour tables or hands off to ReadFrame or ReadFrameAndPalette. Those read a
' run-length encoded frame, paint it through a palette into a BMP file kept in memory, and display
' it. A bad or stalled frame is answered with 0xC8 to ask for a fresh one, while a failed write
' sets COMErrorFlag, which makes the next tick close the form.
Imports System.IO

Public Class frmOTR700VI
    'Variables

    Public ActivePalette As Integer = 0
    ''' <summary>
    ''' Blank placeholder shown at load and after reconnecting. The display code never disposes it,
    ''' unlike the decoded frames that replace it.
    ''' </summary>
    Public image As New Bitmap(240, 320, Imaging.PixelFormat.Format24bppRgb)
    ''' <summary>
    ''' Base colour table, filled by palette message number 0. Tables are indexed by a colour byte
    ''' from the frame data, so only entries 0 to 255 are ever read or written.
    ''' </summary>
    Dim Palette(256) As Color
    Dim Palette1(256) As Color
    Dim Palette2(256) As Color
    Dim Palette3(256) As Color
    Dim Palette4(256) As Color
    ''' <summary>
    ''' Starts with the defaults from BuildPalette_SettingsScreen and is overwritten by a palette
    ''' message for table 5 or by the palette carried in each 0x4D frame.
    ''' </summary>
    Dim Palette5(256) As Color
    Dim CurrentScreen As Integer
    ''' <summary>
    ''' Set when a serial call throws. TimerTick then closes the form, and the closing handler skips
    ''' the byte that leaves remote mode.
    ''' </summary>
    Dim COMErrorFlag As Boolean = False
    ''' <summary>
    ''' Start of the wait for a frame's bytes, used to show the transfer time in Label1.
    ''' </summary>
    Dim MasterTimer As DateTime
    ''' <summary>
    ''' Only its Length is used, as the largest accepted frame size. That is 230454, one more than
    ''' the declared upper bound, and equals the 54-byte BMP header plus 240 x 320 x 3 pixel bytes.
    ''' </summary>
    Dim Bitmap(230453) As Byte
    Dim Model As Integer
    Dim Version As Integer

    ''' <summary>
    ''' When True, the frame readers expect a 0xFF marker and a 16-bit checksum before the size
    ''' field and check the data against that checksum.
    ''' </summary>
    Dim UsingErrorCheck As Boolean = False

    ''' <summary>
    ''' Holds a complete BMP file. BuildBitmapHeader writes the header once, and each frame
    ''' overwrites only pixel bytes from offset 54 onward, so pixels that a short frame doesn't
    ''' reach keep their previous values.
    ''' </summary>
    Dim BitmapStream As New MemoryStream

    'Constants
    Public Const SCREEN_SCAN = 0
    Public Const SCREEN_EVENT = 1
    Public Const SCREEN_FILE = 2
    Public Const SCREEN_LTS = 3

    ''' <summary>
    ''' True while the form is in the compact 240 x 320 view that a right-click in ScreenClick
    ''' switches on.
    ''' </summary>
    Dim Minimized As Boolean = False

    ''' <summary>
    ''' WM_NCHITTEST asks which part of the window a point lies over. HTCLIENT and HTCAPTION are the
    ''' answers for client area and title bar.
    ''' </summary>
    Private Const WM_NCHITTEST As Integer = 132
    Private Const HTCLIENT As Integer = 1
    Private Const HTCAPTION As Integer = 2

    ''' <summary>
    ''' Lets the borderless form be moved by dragging outside its button areas. The base handler
    ''' answers the hit test first, and an answer of client area is then changed to title bar, so
    ''' Windows starts a window move on mouse down.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Override the WndProc method of the form to allow dragging from anywhere in the client area
        Select Case m.Msg
            Case WM_NCHITTEST
                Dim LPos As Point
                ' LParam packs the screen point as two signed 16-bit words, X low and Y high. XOR
                ' with 0x8000 and then subtracting 0x8000 sign-extends each word, so 0xFFFF
                ' becomes -1 while 0x0010 stays 16. This keeps points left of or above the primary
                ' monitor correct.
                LPos.X = CInt((m.LParam.ToInt64() And &HFFFFL) Xor &H8000L) - &H8000
                LPos.Y = CInt(((m.LParam.ToInt64() >> 16) And &HFFFFL) Xor &H8000L) - &H8000
                ' The excluded rectangles below are in client coordinates of the full-size 459 x
                ' 734 layout, so the screen point is converted first.
                LPos = Me.PointToClient(LPos)
                ' The base call has to run before the check so that m.Result holds the default
                ' answer. Only an HTCLIENT answer is rewritten, which leaves borders and other hit
                ' areas unchanged.
                MyBase.WndProc(m)
                ' exclude the button areas from dragging
                If Not (LPos.X > 246 And LPos.X < 322 And LPos.Y > 356 And LPos.Y < 393) And Not (LPos.X > 30 And LPos.X < 107 And LPos.Y > 355 And LPos.Y < 393) And Not (LPos.X > 269 And LPos.X < 346 And LPos.Y > 420 And LPos.Y < 457) And Not (LPos.X > 7 And LPos.X < 83 And LPos.Y > 419 And LPos.Y < 456) And Not (LPos.X > 247 And LPos.X < 322 And LPos.Y > 485 And LPos.Y < 522) And Not (LPos.X > 30 And LPos.X < 106 And LPos.Y > 485 And LPos.Y < 522) And Not (LPos.X > 140 And LPos.X < 213 And LPos.Y > 404 And LPos.Y < 478) And Not (LPos.X > 134 And LPos.X < 220 And LPos.Y > 361 And LPos.Y < 396) And Not (LPos.X > 133 And LPos.X < 220 And LPos.Y > 483 And LPos.Y < 520) And Not (LPos.X > 96 And LPos.X < 132 And LPos.Y > 397 And LPos.Y < 484) And Not (LPos.X > 221 And LPos.X < 258 And LPos.Y > 397 And LPos.Y < 484) And Not (LPos.X > 208 And LPos.Y > 543) Then
                    If m.Result.ToInt32 = HTCLIENT Then m.Result = CType(HTCAPTION, IntPtr)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub


    ''' <summary>
    ''' The order of steps matters here. frmMain's connection thread is suspended before any byte is
    ''' sent, so nothing else reads the port during the handshake. Each handshake step waits up to 1
    ''' s and closes the form if no reply comes.
    ''' </summary>
    Private Sub frmVirtualScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Disable main GUI
        frmMain.Enabled = False

        PictureBox1.Image = image

        ' Gives Palette5 colours before any palette for table 5 has been received, so a 0x4C frame
        ' can be drawn right away.
        BuildPalette_SettingsScreen()

        ' Written once here. Later frames only rewrite the pixel bytes that follow it.
        BuildBitmapHeader()

        ToolStrip1.RenderMode = ToolStripRenderMode.Professional

        Label1.BackColor = Color.Transparent

        ' From here on, only this form's timer and handlers read frmMain.SerialPort1. The
        ' FormClosing handler resumes the thread.
        frmMain.ConnectionManagerThread.Suspend()

        'Turn on remote control mode
        SendByte(&H3)
        ' Only the arrival of one reply byte is checked, not its value. The ReadExisting call
        ' below throws that byte away.
        If WaitForBytesWithTimeout(1, 1000) Then
            'OK
        Else
            'Exit the form
            Me.Close()
            Exit Sub
        End If


        ' Discards the acknowledgement and anything else buffered, so the model reply starts at a
        ' known point.
        frmMain.SerialPort1.ReadExisting()

        'Retrieve Model Numbers
        SendByte(&HCB)
        ' Waits for the 4 bytes it reads. The first byte is overwritten, so Model keeps the second.
        ' Version is the next two, high byte first, so 0x01, 0x2C gives 300.
        If WaitForBytesWithTimeout(4, 1000) Then
            'OK
            Model = frmMain.SerialPort1.ReadByte
            Model = frmMain.SerialPort1.ReadByte
            Version = frmMain.SerialPort1.ReadByte
            Version = Version << 8
            Version = Version Or frmMain.SerialPort1.ReadByte
            ' Drops any bytes beyond the four reply bytes.
            frmMain.SerialPort1.ReadExisting()
        Else
            'Exit the form
            Me.Close()
            Exit Sub
        End If

        'Force an update from the OTDR
        SendByte(&H28)

        ' From now on TimerTick polls the port for frames and palettes.
        ComTimer.Start()

    End Sub

    ''' <summary>
    ''' Close is reached from Load's failed handshakes, TimerTick, SendByte, Shutdown and the exit
    ''' button. Every one of these comes after Load has suspended frmMain's thread, which is resumed
    ''' here.
    ''' </summary>
    Private Sub frmVirtualScreen_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        'Turn off remote control mode
        If COMErrorFlag = False Then
            SendByte(&H4)
        End If

        'Re-Enable Main GUI
        frmMain.Enabled = True
        ' The compact view hides the main form, so it is shown again here.
        frmMain.Visible = True

        'Resume COM thread manager
        frmMain.ConnectionManagerThread.Resume()

    End Sub

    ''' <summary>
    ''' Each tick reads at most one command byte and handles that message completely. The frame
    ''' readers therefore hold the UI thread until the frame arrives, times out or fails the
    ''' checksum. Nothing is read while no bytes are waiting.
    ''' </summary>
    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComTimer.Tick

        Dim Data As Integer

        ' A serial failure recorded on an earlier call ends the session on this tick.
        If COMErrorFlag = True Then
            Me.Close()
            Exit Sub
        End If

        Try
            If frmMain.SerialPort1.BytesToRead = 0 Then
                Exit Sub
            Else

                'Seems like the buffer is getting full when the frame data is streaming in
                If frmMain.SerialPort1.BytesToRead > 100000 Then
                    frmMain.SerialPort1.ReadExisting()
                    If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
                End If
            End If

        Catch ex As Exception
            ' Any exception from BytesToRead is treated as a lost port.
            COMErrorFlag = True
            Me.Close()
            Exit Sub
        End Try

        ' The first byte selects the action, and the frame readers consume the rest of the
        ' message.
        Data = frmMain.SerialPort1.ReadByte

        ' 0x45 and 0x48 to 0x4C set ActivePalette to 0 through 5 and expect a checksummed frame.
        ' 0x47 is checksummed and keeps the current palette. 0x46 has no checksum and also keeps
        ' the current palette. 0x4D carries its own palette, which goes into Palette5.
        If Data = &H45 Then

            ActivePalette = 0
            ' The flag is set only for this frame and cleared afterwards, so it doesn't carry over
            ' to the next command.
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H46 Then

            UsingErrorCheck = False

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow

            Exit Sub

        ElseIf Data = &H47 Then

            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H48 Then

            ActivePalette = 1
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H49 Then

            ActivePalette = 2
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H4A Then

            ActivePalette = 3
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H4B Then

            ActivePalette = 4
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H4C Then

            ActivePalette = 5
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrame()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H4D Then

            ' Unlike the other frames, this one ends with 768 palette bytes. ReadFrameAndPalette
            ' stores them in Palette5 before painting.
            ActivePalette = 5
            UsingErrorCheck = True

            'Draws the screen (with palette)
            Me.Cursor = Cursors.WaitCursor
            ReadFrameAndPalette()
            Me.Cursor = Cursors.Arrow
            UsingErrorCheck = False
            Exit Sub

        ElseIf Data = &H44 Then

            'Redraws a section of the screen (with palette)

            Exit Sub

        ElseIf Data = &H50 Then

            'Palette load
            Data = frmMain.SerialPort1.ReadByte
            ' A palette message is 0x50, 0x41 and 0x4C, then a table number: 1 to 5 load Palette1
            ' to Palette5, and 0x63 loads the base Palette. The 768 colour bytes follow. If a
            ' prefix byte doesn't match, the bytes read so far are lost and the rest stays
            ' buffered for later ticks.
            If Data = &H41 Then
                Data = frmMain.SerialPort1.ReadByte
                If Data = &H4C Then
                    Data = frmMain.SerialPort1.ReadByte
                    If Data = &H1 Then
                        LoadPalette(1)
                    End If

                    If Data = &H2 Then
                        LoadPalette(2)
                    End If

                    If Data = &H3 Then
                        LoadPalette(3)
                    End If

                    If Data = &H4 Then
                        LoadPalette(4)
                    End If

                    If Data = &H5 Then
                        LoadPalette(5)
                    End If

                    If Data = &H63 Then
                        LoadPalette(0)
                        Exit Sub
                    End If

                End If

            End If

        Else
            ' Any unrecognised command byte empties the input buffer, so reading picks up again at
            ' the next message.
            frmMain.SerialPort1.ReadExisting()
        End If

    End Sub

    ''' <summary>
    ''' Consumes one frame without drawing it. It waits up to 3 s for 6 bytes and skips three more
    ''' when the first byte is 0x47. It then reads a 32-bit big-endian size, waits up to 2 s for
    ''' that many bytes and discards everything buffered. Both waits poll in a tight loop, and a
    ''' timeout returns False with the bytes left in place.
    ''' </summary>
    Private Function ReadFrameTest() As Boolean

        Dim FrameSize As Integer
        Dim Timeout As DateTime

        Timeout = Now.AddSeconds(3)
        Do Until frmMain.SerialPort1.BytesToRead >= 6
            If Now > Timeout Then
                Return False
            End If
        Loop

        Dim Temp As Integer

        Temp = frmMain.SerialPort1.ReadByte

        If Temp = &H47 Then
            'Skip past reserved bytes
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
        End If

        'Get size of data
        FrameSize = frmMain.SerialPort1.ReadByte
        ' Big-endian assembly: the bytes 00 01 2C 00 give 0x00012C00, which is 76800.
        FrameSize = FrameSize << 8
        FrameSize = FrameSize Or frmMain.SerialPort1.ReadByte
        FrameSize = FrameSize << 8
        FrameSize = FrameSize Or frmMain.SerialPort1.ReadByte
        FrameSize = FrameSize << 8
        FrameSize = FrameSize Or frmMain.SerialPort1.ReadByte

        Timeout = Now.AddSeconds(2)
        Do Until frmMain.SerialPort1.BytesToRead >= FrameSize
            If Now > Timeout Then
                Return False
            End If
        Loop

        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        Return True

    End Function

    ''' <summary>
    ''' With UsingErrorCheck set, the frame starts with 0xFF and a 16-bit checksum. A 4-byte
    ''' big-endian size follows, then size - 768 bytes of run-length pairs and 256 RGB triples. The
    ''' triples replace Palette5 and the frame is painted with them. A failure at any stage sends
    ''' 0xC8, the same 200 that ForceUpdateBtn sends, and returns with the display unchanged.
    ''' </summary>
    Private Sub ReadFrameAndPalette()
        Dim FrameSize As Integer
        Dim Index As Integer = 0
        Dim ByteCount, ColorByte As Integer
        Dim RunLength As Integer = 0
        Dim NumBytes As Integer = 0
        Dim TimeOut As DateTime
        Dim BufferSize As Integer = 0
        Dim TimeSpan As TimeSpan
        Dim ReceivedChecksum As Integer = 0
        Dim CalculatedChecksum As Integer = 0
        Dim CompressedSize As Integer

        'Takes a screen image and draws it to the screen (with palette)

        'Reads byte stream
        If UsingErrorCheck = True Then
            ' The marker byte is consumed either way. On a mismatch, nothing more of the frame is
            ' read here.
            If frmMain.SerialPort1.ReadByte <> &HFF Then
                SendByte(&HC8)
                Exit Sub
            Else
                'Get checksum
                ReceivedChecksum = frmMain.SerialPort1.ReadByte()
                ' The checksum is big-endian, so 0x01 followed by 0x09 gives 265.
                ReceivedChecksum = ReceivedChecksum << 8
                ReceivedChecksum = ReceivedChecksum Or frmMain.SerialPort1.ReadByte()
            End If
        End If

        'Get the size of the data stream
        CompressedSize = frmMain.SerialPort1.ReadByte
        CompressedSize = CompressedSize << 8
        CompressedSize = CompressedSize Or frmMain.SerialPort1.ReadByte
        CompressedSize = CompressedSize << 8
        CompressedSize = CompressedSize Or frmMain.SerialPort1.ReadByte
        CompressedSize = CompressedSize << 8
        ' For example, 00 00 05 00 gives 1280, which is 512 bytes of pairs plus 768 palette bytes.
        ' A first byte of 0x80 or more shifts into bit 31 and makes the Integer negative, which
        ' the next check rejects as below 768.
        CompressedSize = CompressedSize Or frmMain.SerialPort1.ReadByte

        'A frame carries a 768 byte palette and no more image data than the bitmap holds
        If CompressedSize < 768 OrElse CompressedSize - 768 > Bitmap.Length Then
            SendByte(&HC8)
            Exit Sub
        End If

        'Establish receive buffers
        Dim ReceiveBuffer(CompressedSize - 768) As Byte
        ' Holds 769 elements, of which only the first 768 are filled and used.
        Dim PalatteBuffer(768) As Byte

        'Wait some time for the bytes to start to arrive
        TimeOut = Now.AddMilliseconds(500)

        'Get number of bytes coming in depending on data size and compression
        MasterTimer = Now
        ' TimeOut restarts whenever BytesToRead grows, so a slow but steady transfer of any length
        ' is accepted. 500 ms without a new byte ends the wait. In that case 0xC8 requests a new
        ' frame and the partial bytes stay in the buffer.
        Do Until frmMain.SerialPort1.BytesToRead >= CompressedSize

            If frmMain.SerialPort1.BytesToRead > BufferSize Then
                'New data coming in

                'Reset timer on new data coming in
                BufferSize = frmMain.SerialPort1.BytesToRead
                TimeOut = Now.AddMilliseconds(500)

            ElseIf Now > TimeOut Then


                'Send force asnyc update (timeout)
                SendByte(&HC8)
                Exit Sub

            End If


        Loop

        TimeSpan = Now.Subtract(MasterTimer)

        ' Shows the time from the start of the wait until all bytes were buffered, with the baud
        ' rate divided by 1000 and floored. For example, 921600 baud shows as 921kb/s.
        Label1.Text = Math.Floor(TimeSpan.TotalMilliseconds).ToString & "ms @ " & Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString & "kb/s"


        ' SerialPort.Read can return fewer bytes than requested, so each loop keeps filling the
        ' rest of its buffer until the count is reached. The image pairs come first in the stream
        ' and the palette last.
        Do While NumBytes < CompressedSize - 768
            NumBytes = NumBytes + frmMain.SerialPort1.Read(ReceiveBuffer, NumBytes, CompressedSize - 768 - NumBytes)
        Loop
        NumBytes = 0
        Do While NumBytes < 768
            NumBytes = NumBytes + frmMain.SerialPort1.Read(PalatteBuffer, NumBytes, 768 - NumBytes)
        Loop

        If UsingErrorCheck = True Then
            'Do checksum calculation
            For x = 0 To CompressedSize - 768
                CalculatedChecksum = CalculatedChecksum + ReceiveBuffer(x)
            Next

            CalculatedChecksum = CalculatedChecksum Mod 65536

            If CalculatedChecksum <> ReceivedChecksum Then
                SendByte(&HC8)
                Exit Sub
            End If

        End If


        'Drawing code

        Dim ColorIndex As Integer = 0

        ' ColorIndex steps through 0, 3, ... 765, and ColorIndex / 3 gives entries 0 to 255; for
        ' example 765 / 3 = 255.
        Do

            Dim R, G, B As Integer
            R = PalatteBuffer(ColorIndex + 0)
            G = PalatteBuffer(ColorIndex + 1)
            B = PalatteBuffer(ColorIndex + 2)

            Palette5(ColorIndex / 3) = Color.FromArgb(255, R, G, B)

            ColorIndex = ColorIndex + &H3

        Loop While ColorIndex <= 767


        ' 0x38435 is 230453, the last byte of the BMP. Pixels are written backwards from there,
        ' three bytes each, with red at the highest offset and blue at the lowest, which is BMP's
        ' blue, green, red byte order. BMP rows run bottom-up, so the first received pixel lands
        ' at the right end of the top row. The horizontal flip after decoding moves it to the
        ' top-left.
        Index = &H38435

        Do While ByteCount < (CompressedSize - 768)
            ' Each pair is a run length followed by a palette index. The pair 03 05 paints three
            ' pixels with entry 5, and a run length of 0 paints nothing.
            RunLength = ReceiveBuffer(ByteCount)
            ByteCount = ByteCount + 1
            ColorByte = ReceiveBuffer(ByteCount)
            ByteCount = ByteCount + 1

            For x = 1 To RunLength
                BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                ' For Palette5(1), which is (179, 255, 179), this writes 179 at Index, 255 at
                ' Index - 1 and 179 at Index - 2.
                BitmapStream.WriteByte((Palette5(ColorByte).ToArgb And &HFF0000) >> 16)
                BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                BitmapStream.WriteByte((Palette5(ColorByte).ToArgb And &HFF00) >> 8)
                BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                BitmapStream.WriteByte((Palette5(ColorByte).ToArgb And &HFF) >> 0)
                Index = Index - 3

                'Avoid buffer overflow from bad transmission or loss of sync
                If Index < &H36 Then
                    ' Exit Do leaves the pair loop as well as the run, so decoding ends after
                    ' 76800 pixels. The last pixel fills offsets 54 to 56, Index then drops to 53,
                    ' below the header end at 54, and any further pairs are ignored.
                    Exit Do
                End If
            Next
        Loop

        ' The old image is kept so it can be disposed once the new one is shown. The placeholder
        ' bitmap is excluded because Connect shows it again.
        Dim OldImage As System.Drawing.Image = PictureBox1.Image
        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        ' Decoding leaves the stream position in the middle, so it is rewound before
        ' Image.FromStream reads the whole BMP from the start.
        PictureBox1.Image = Image.FromStream(BitmapStream)
        PictureBox1.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        If OldImage IsNot Nothing AndAlso OldImage IsNot image Then OldImage.Dispose()

    End Sub

    ''' <summary>
    ''' Uses the same framing as ReadFrameAndPalette without the palette trailer, and paints through
    ''' the table that ActivePalette selects. A failure sends 0xC8 and leaves the display unchanged.
    ''' </summary>
    Private Sub ReadFrame()
        Dim FrameSize As Integer
        Dim Index As Integer = 0
        Dim ByteCount, ColorByte As Integer
        Dim RunLength As Integer = 0
        Dim NumBytes As Integer = 0
        Dim TimeOut As DateTime
        Dim BufferSize As Integer = 0
        Dim TimeSpan As TimeSpan
        Dim ReceivedChecksum As Integer = 0
        Dim CalculatedChecksum As Integer = 0
        Dim CompressedSize As Integer

        'Takes a screen image and draws it to the screen (with palette)

        'Reads byte stream
        If UsingErrorCheck = True Then
            If frmMain.SerialPort1.ReadByte <> &HFF Then
                SendByte(&HC8)
                Exit Sub
            Else

                'Get checksum

                ReceivedChecksum = frmMain.SerialPort1.ReadByte()
                ReceivedChecksum = ReceivedChecksum << 8
                ReceivedChecksum = ReceivedChecksum Or frmMain.SerialPort1.ReadByte()
            End If
        End If

        'Get the size of the data stream
        CompressedSize = frmMain.SerialPort1.ReadByte
        CompressedSize = CompressedSize << 8
        CompressedSize = CompressedSize Or frmMain.SerialPort1.ReadByte
        CompressedSize = CompressedSize << 8
        CompressedSize = CompressedSize Or frmMain.SerialPort1.ReadByte
        CompressedSize = CompressedSize << 8
        CompressedSize = CompressedSize Or frmMain.SerialPort1.ReadByte

        'A frame carries no more image data than the bitmap holds
        If CompressedSize < 0 OrElse CompressedSize > Bitmap.Length Then
            SendByte(&HC8)
            Exit Sub
        End If

        'Establish receive buffers
        Dim ReceiveBuffer(CompressedSize) As Byte

        'Wait some time for the bytes to start to arrive
        TimeOut = Now.AddMilliseconds(500)

        'Get number of bytes coming in depending on data size and compression
        MasterTimer = Now
        ' This wait resets on each new byte and gives up after 500 ms without progress, the same
        ' as in ReadFrameAndPalette.
        Do Until frmMain.SerialPort1.BytesToRead >= CompressedSize

            If frmMain.SerialPort1.BytesToRead > BufferSize Then
                'New data coming in

                'Reset timer on new data coming in
                BufferSize = frmMain.SerialPort1.BytesToRead
                TimeOut = Now.AddMilliseconds(500)

            ElseIf Now > TimeOut Then

                'Send force asnyc update (timeout)
                SendByte(&HC8)
                Exit Sub

            End If


        Loop

        TimeSpan = Now.Subtract(MasterTimer)

        Label1.Text = Math.Floor(TimeSpan.TotalMilliseconds).ToString & "ms @ " & Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString & "kb/s"


        ' Read may return only part of the request, so the loop repeats until the buffer holds all
        ' the data.
        Do While NumBytes < CompressedSize
            NumBytes = NumBytes + frmMain.SerialPort1.Read(ReceiveBuffer, NumBytes, CompressedSize - NumBytes)
        Loop

        If UsingErrorCheck = True Then
            'Do checksum calculation
            For x = 0 To CompressedSize - 1
                CalculatedChecksum = CalculatedChecksum + ReceiveBuffer(x)
            Next

            CalculatedChecksum = CalculatedChecksum Mod 65536

            If CalculatedChecksum <> ReceivedChecksum Then
                SendByte(&HC8)
                Exit Sub
            End If

        End If

        'Drawing code
        Index = &H38435

        Do While ByteCount < CompressedSize
            RunLength = ReceiveBuffer(ByteCount)
            ByteCount = ByteCount + 1
            ColorByte = ReceiveBuffer(ByteCount)
            ByteCount = ByteCount + 1

            For x = 1 To RunLength

                ' An ActivePalette value outside 0 to 5 writes nothing, but Index still moves on,
                ' so those pixels keep the previous frame's colours.
                If ActivePalette = 0 Then
                    BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(ColorByte).ToArgb And &HFF0000) >> 16)
                    BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(ColorByte).ToArgb And &HFF00) >> 8)
                    BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(ColorByte).ToArgb And &HFF) >> 0)
                ElseIf ActivePalette = 1 Then

                    BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(ColorByte).ToArgb And &HFF0000) >> 16)
                    BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(ColorByte).ToArgb And &HFF00) >> 8)
                    BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(ColorByte).ToArgb And &HFF) >> 0)

                ElseIf ActivePalette = 2 Then
                    BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(ColorByte).ToArgb And &HFF0000) >> 16)
                    BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(ColorByte).ToArgb And &HFF00) >> 8)
                    BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(ColorByte).ToArgb And &HFF) >> 0)

                ElseIf ActivePalette = 3 Then
                    BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette3(ColorByte).ToArgb And &HFF0000) >> 16)
                    BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette3(ColorByte).ToArgb And &HFF00) >> 8)
                    BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette3(ColorByte).ToArgb And &HFF) >> 0)

                ElseIf ActivePalette = 4 Then
                    BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette4(ColorByte).ToArgb And &HFF0000) >> 16)
                    BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette4(ColorByte).ToArgb And &HFF00) >> 8)
                    BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette4(ColorByte).ToArgb And &HFF) >> 0)

                ElseIf ActivePalette = 5 Then
                    BitmapStream.Seek(Index, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette5(ColorByte).ToArgb And &HFF0000) >> 16)
                    BitmapStream.Seek(Index - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette5(ColorByte).ToArgb And &HFF00) >> 8)
                    BitmapStream.Seek(Index - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette5(ColorByte).ToArgb And &HFF) >> 0)

                End If

                Index = Index - 3

                'Avoid buffer overflow from bad transmission or loss of sync
                If Index < &H36 Then
                    ' Ends decoding once the write position passes the 54-byte header, as in
                    ' ReadFrameAndPalette.
                    Exit Do
                End If
            Next
        Loop

        Dim OldImage As System.Drawing.Image = PictureBox1.Image
        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        PictureBox1.Image = Image.FromStream(BitmapStream)
        PictureBox1.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        If OldImage IsNot Nothing AndAlso OldImage IsNot image Then OldImage.Dispose()

    End Sub

    Private Sub ReadFile()


    End Sub

    ''' <summary>
    ''' The position is taken from Cursor.Position converted to PictureBox1's client coordinates,
    ''' not from e.Location. A left click sends coordinates to the device, and any other button
    ''' toggles the compact view.
    ''' </summary>
    Private Sub ScreenClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick

        Dim CursorPosition As Point

        'Get click location on picturebox and return coordinates into frame
        CursorPosition = PictureBox1.PointToClient(Cursor.Position)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Normal mouse click to OTDR

            'Check if we are within the boundaries of the OTDR's screen
            If (CursorPosition.X < 0 Or CursorPosition.X > 240) = False Then
                If (CursorPosition.Y < 0 Or CursorPosition.Y > 320) = False Then
                    ' Any buffered input, including part of a frame, is discarded before the click
                    ' is sent.
                    frmMain.SerialPort1.BaseStream.Flush()
                    frmMain.SerialPort1.ReadExisting()

                    ' A click at (200, 150) sends 0x12, 0x00, 0xC8, 0x00, 0x96. The Sleep calls
                    ' space the bytes out and hold the UI thread for 550 ms in total.
                    SendByte(&H12)
                    Threading.Thread.Sleep(250)
                    SendByte(CByte(CursorPosition.X >> 8))
                    Threading.Thread.Sleep(100)
                    SendByte(CByte(CursorPosition.X And 255))
                    Threading.Thread.Sleep(100)
                    SendByte(CByte(CursorPosition.Y >> 8))
                    Threading.Thread.Sleep(100)
                    SendByte(CByte(CursorPosition.Y And 255))

                End If
            End If


        Else
            'Right click minimizes the application

            'Minimize
            If Minimized = False Then

                ' The form shrinks to exactly the 240 x 320 picture at the origin with everything
                ' else hidden. A fixed border is added so the window still has a title bar for
                ' moving.
                Minimized = True

                Me.Size = New Size(240, 320)

                PictureBox1.Location = New Point(0, 0)

                ToolStrip1.Visible = False
                PictureBox2.Visible = False
                PictureBox3.Visible = False

                'Hide parent application when minimized
                frmMain.Visible = False

                'Make window with border
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

            Else
                'Restore
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                ' Removing the border again restores the 459 x 734 layout that WndProc's excluded
                ' rectangles are measured in.
                Minimized = False

                'Set Size
                Me.Size = New Size(459, 734)

                'Set screen position
                PictureBox1.Location = New Point(108, 143)

                'Show Details
                ToolStrip1.Visible = True
                PictureBox2.Visible = True
                PictureBox3.Visible = True

                'Show Main Form (hidden when minimized)
                frmMain.Visible = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' 200 is 0xC8, the same byte the frame readers send after a failed frame.
    ''' </summary>
    Private Sub ForceUpdateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ForceUpdateBtn.Click

        'Force full screen update to the virtual screen
        SendByte(200)

    End Sub

    Private Sub DisconnectBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectBtn.Click

        ' The button's text doubles as the connection state, with "Disconnect" meaning remote mode
        ' is on. TimerTick keeps polling in both states.
        If DisconnectBtn.Text = "Disconnect" Then

            'Turn off remote control mode
            SendByte(&H4)
            PictureBox1.Image = Nothing
            DisconnectBtn.Text = "Connect"

        Else

            'Turn on remote control mode
            SendByte(&H3)
            ' The placeholder stays visible until the forced update below produces a frame.
            PictureBox1.Image = image

            DisconnectBtn.Text = "Disconnect"

            'Force a screen update
            SendByte(200)

        End If

    End Sub

    ''' <summary>
    ''' Button2, which is No, is the default answer. 0x01 is sent, and only when a reply byte
    ''' arrives within 1 s is 255 sent and the form closed. Otherwise the form stays open. The reply
    ''' byte is not read here.
    ''' </summary>
    Private Sub Shutdown()

        If MessageBox.Show("Once shut down the instrument CANNOT be restarted remotely. Are you sure you want to shut down the instrument?", "Confirm Shutdown", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

            'Shutdown OTDR
            SendByte(&H1)
            If WaitForBytesWithTimeout(1, 1000) = True Then
                'Shutdown Command Acknowledged
                SendByte(255)

                'Close form
                Me.Close()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only element 0 of the two-element buffer is written, and the write is flushed at once. Any
    ''' exception sets COMErrorFlag and closes the form. Callers get no other signal and carry on
    ''' after the call returns.
    ''' </summary>
    Private Sub SendByte(ByVal data As Byte)

        Dim DataBuffer(1) As Byte

        DataBuffer(0) = data

        Try
            frmMain.SerialPort1.Write(DataBuffer, 0, 1)

            frmMain.SerialPort1.BaseStream.Flush()

        Catch ex As Exception
            COMErrorFlag = True
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Polls BytesToRead in a tight loop without sleeping, so the calling thread stays busy for up
    ''' to msTimeout. Returns True once at least the requested number of bytes is buffered, and
    ''' reads none of them.
    ''' </summary>
    Private Function WaitForBytesWithTimeout(ByVal bytes As Integer, ByVal msTimeout As Integer) As Boolean
        'try to wait for bytes until timeOut is reached.
        Dim fTimeout As DateTime
        fTimeout = Now.AddMilliseconds(msTimeout)
        Do Until frmMain.SerialPort1.BytesToRead >= bytes
            If Now > fTimeout Then
                Return False
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Reads 256 RGB triples, 768 bytes in all, and stores them with full alpha in the table that
    ''' num picks: 0 is Palette and 1 to 5 are Palette1 to Palette5. The bytes are consumed whatever
    ''' num is, so any other value simply discards them.
    ''' </summary>
    Private Sub LoadPalette(ByVal num)

        Dim R, G, B As Integer

        For x = 0 To 255

            R = frmMain.SerialPort1.ReadByte
            G = frmMain.SerialPort1.ReadByte
            B = frmMain.SerialPort1.ReadByte

            If num = 0 Then
                'Base palette
                Palette(x) = Color.FromArgb(255, R, G, B)
            End If


            If num = 1 Then
                'Event 1 palette
                Palette1(x) = Color.FromArgb(255, R, G, B)
            End If


            If num = 2 Then
                'Event 2 palette
                Palette2(x) = Color.FromArgb(255, R, G, B)
            End If

            If num = 3 Then
                'Fiber scope palette
                Palette3(x) = Color.FromArgb(255, R, G, B)
            End If

            If num = 4 Then
                'LTS palette
                Palette4(x) = Color.FromArgb(255, R, G, B)
            End If

            If num = 5 Then
                'Settings palette
                Palette5(x) = Color.FromArgb(255, R, G, B)
            End If

        Next


    End Sub

    ''' <summary>
    ''' Writes from offset 0. The file header gives a size of 0x38436, which is 230454, and a pixel
    ''' offset of 0x36, which is 54. The info header gives a width of 240 and a height of 320,
    ''' positive so rows are stored bottom-up, with 24 bits per pixel and no compression. Frame
    ''' decoding fills the stream from offset 54 to the end.
    ''' </summary>
    Private Sub BuildBitmapHeader()

        BitmapStream.Seek(0, IO.SeekOrigin.Begin)

        'BITMAPFILEHEADER
        BitmapStream.WriteByte(&H42)                      '(42,4D,36,84,03,00,00,00,00,00,36,00,00,00) 14 Bytes
        BitmapStream.WriteByte(&H4D)                      ' Signature, file size, reserved, pixel data offset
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

        'BITMAPINFOHEADER
        BitmapStream.WriteByte(&H28)                      '(28 00 00 00 F0 00 00 00 40 01 00 00 01 00 18 00 00 00 00 00 00 84 03 00 ...) 40 Bytes
        BitmapStream.WriteByte(&H0)                      ' Length 40, width 240, height 320, 1 plane, 24 bits, no compression, image size
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&HF0)

        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H40)

        BitmapStream.WriteByte(&H1)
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
    ''' Defaults for Palette5 until a table 5 palette message or a 0x4D frame replaces them. Entries
    ''' 177 to 239 form a grey ramp rising by 4 per entry, from 4 to 252.
    ''' </summary>
    Private Sub BuildPalette_SettingsScreen()

        Palette5(0) = Color.FromArgb(255, 0, 0, 0)
        Palette5(1) = Color.FromArgb(255, 179, 255, 179)
        Palette5(2) = Color.FromArgb(255, 221, 255, 221)
        Palette5(3) = Color.FromArgb(255, 100, 200, 100)
        Palette5(4) = Color.FromArgb(255, 168, 255, 168)
        Palette5(5) = Color.FromArgb(255, 209, 209, 209)
        Palette5(6) = Color.FromArgb(255, 225, 225, 255)
        Palette5(7) = Color.FromArgb(255, 202, 202, 255)
        Palette5(8) = Color.FromArgb(255, 128, 128, 128)
        Palette5(9) = Color.FromArgb(255, 192, 192, 192)
        Palette5(10) = Color.FromArgb(255, 255, 255, 0)
        Palette5(11) = Color.FromArgb(255, 255, 255, 183)
        Palette5(12) = Color.FromArgb(255, 202, 202, 0)
        Palette5(13) = Color.FromArgb(255, 255, 145, 145)
        Palette5(14) = Color.FromArgb(255, 255, 213, 213)
        Palette5(15) = Color.FromArgb(255, 196, 0, 0)
        Palette5(16) = Color.FromArgb(255, 155, 255, 155)
        Palette5(17) = Color.FromArgb(255, 193, 255, 193)
        Palette5(18) = Color.FromArgb(255, 74, 255, 193)
        Palette5(19) = Color.FromArgb(255, 51, 51, 51)
        Palette5(20) = Color.FromArgb(255, 68, 68, 68)
        Palette5(21) = Color.FromArgb(255, 85, 85, 85)
        Palette5(22) = Color.FromArgb(255, 102, 102, 102)
        Palette5(23) = Color.FromArgb(255, 119, 119, 119)
        Palette5(24) = Color.FromArgb(255, 136, 136, 136)
        Palette5(25) = Color.FromArgb(255, 153, 153, 153)
        Palette5(26) = Color.FromArgb(255, 170, 170, 170)
        Palette5(27) = Color.FromArgb(255, 187, 187, 187)
        Palette5(28) = Color.FromArgb(255, 204, 204, 204)
        Palette5(29) = Color.FromArgb(255, 221, 221, 221)
        Palette5(30) = Color.FromArgb(255, 238, 238, 238)
        Palette5(31) = Color.FromArgb(255, 255, 255, 255)
        Palette5(32) = Color.FromArgb(255, 0, 0, 255)
        Palette5(33) = Color.FromArgb(255, 68, 0, 255)
        Palette5(34) = Color.FromArgb(255, 119, 0, 255)
        Palette5(35) = Color.FromArgb(255, 187, 0, 255)
        Palette5(36) = Color.FromArgb(255, 255, 0, 255)
        Palette5(37) = Color.FromArgb(255, 255, 0, 0)
        Palette5(38) = Color.FromArgb(255, 255, 0, 0)
        Palette5(39) = Color.FromArgb(255, 255, 0, 0)
        Palette5(40) = Color.FromArgb(255, 255, 0, 0)
        Palette5(41) = Color.FromArgb(255, 255, 68, 0)
        Palette5(42) = Color.FromArgb(255, 255, 119, 0)
        Palette5(43) = Color.FromArgb(255, 255, 187, 0)
        Palette5(44) = Color.FromArgb(255, 255, 255, 0)
        Palette5(45) = Color.FromArgb(255, 187, 255, 0)
        Palette5(46) = Color.FromArgb(255, 119, 255, 0)
        Palette5(47) = Color.FromArgb(255, 68, 255, 0)
        Palette5(48) = Color.FromArgb(255, 0, 255, 0)
        Palette5(49) = Color.FromArgb(255, 0, 255, 68)
        Palette5(50) = Color.FromArgb(255, 0, 255, 119)
        Palette5(51) = Color.FromArgb(255, 0, 255, 187)
        Palette5(52) = Color.FromArgb(255, 0, 255, 255)
        Palette5(53) = Color.FromArgb(255, 0, 187, 255)
        Palette5(54) = Color.FromArgb(255, 0, 119, 255)
        Palette5(55) = Color.FromArgb(255, 0, 68, 255)
        Palette5(56) = Color.FromArgb(255, 119, 119, 255)
        Palette5(57) = Color.FromArgb(255, 153, 119, 255)
        Palette5(58) = Color.FromArgb(255, 187, 119, 255)
        Palette5(59) = Color.FromArgb(255, 221, 119, 255)
        Palette5(60) = Color.FromArgb(255, 255, 119, 255)
        Palette5(61) = Color.FromArgb(255, 255, 119, 221)
        Palette5(62) = Color.FromArgb(255, 255, 119, 187)
        Palette5(63) = Color.FromArgb(255, 255, 119, 153)
        Palette5(64) = Color.FromArgb(255, 255, 119, 119)
        Palette5(65) = Color.FromArgb(255, 255, 153, 119)
        Palette5(66) = Color.FromArgb(255, 255, 187, 119)
        Palette5(67) = Color.FromArgb(255, 255, 221, 119)
        Palette5(68) = Color.FromArgb(255, 255, 255, 119)
        Palette5(69) = Color.FromArgb(255, 221, 255, 119)
        Palette5(70) = Color.FromArgb(255, 187, 255, 119)
        Palette5(71) = Color.FromArgb(255, 153, 255, 119)
        Palette5(72) = Color.FromArgb(255, 119, 255, 119)
        Palette5(73) = Color.FromArgb(255, 119, 255, 153)
        Palette5(74) = Color.FromArgb(255, 119, 255, 187)
        Palette5(75) = Color.FromArgb(255, 119, 255, 221)
        Palette5(76) = Color.FromArgb(255, 119, 255, 255)
        Palette5(77) = Color.FromArgb(255, 119, 221, 255)
        Palette5(78) = Color.FromArgb(255, 119, 187, 255)
        Palette5(79) = Color.FromArgb(255, 119, 153, 255)
        Palette5(80) = Color.FromArgb(255, 187, 187, 255)
        Palette5(81) = Color.FromArgb(255, 204, 187, 255)
        Palette5(82) = Color.FromArgb(255, 221, 187, 255)
        Palette5(83) = Color.FromArgb(255, 238, 187, 255)
        Palette5(84) = Color.FromArgb(255, 255, 187, 255)
        Palette5(85) = Color.FromArgb(255, 255, 187, 238)
        Palette5(86) = Color.FromArgb(255, 255, 187, 221)
        Palette5(87) = Color.FromArgb(255, 255, 187, 204)
        Palette5(88) = Color.FromArgb(255, 255, 187, 187)
        Palette5(89) = Color.FromArgb(255, 255, 204, 187)
        Palette5(90) = Color.FromArgb(255, 255, 221, 187)
        Palette5(91) = Color.FromArgb(255, 255, 238, 187)
        Palette5(92) = Color.FromArgb(255, 255, 255, 187)
        Palette5(93) = Color.FromArgb(255, 238, 255, 187)
        Palette5(94) = Color.FromArgb(255, 221, 255, 187)
        Palette5(95) = Color.FromArgb(255, 204, 255, 187)
        Palette5(96) = Color.FromArgb(255, 187, 255, 187)
        Palette5(97) = Color.FromArgb(255, 187, 255, 204)
        Palette5(98) = Color.FromArgb(255, 187, 255, 221)
        Palette5(99) = Color.FromArgb(255, 187, 255, 238)
        Palette5(100) = Color.FromArgb(255, 187, 255, 255)
        Palette5(101) = Color.FromArgb(255, 187, 238, 255)
        Palette5(102) = Color.FromArgb(255, 187, 221, 255)
        Palette5(103) = Color.FromArgb(255, 187, 204, 255)
        Palette5(104) = Color.FromArgb(255, 0, 0, 119)
        Palette5(105) = Color.FromArgb(255, 17, 0, 119)
        Palette5(106) = Color.FromArgb(255, 51, 0, 119)
        Palette5(107) = Color.FromArgb(255, 85, 0, 119)
        Palette5(108) = Color.FromArgb(255, 119, 0, 119)
        Palette5(109) = Color.FromArgb(255, 119, 0, 85)
        Palette5(110) = Color.FromArgb(255, 119, 0, 51)
        Palette5(111) = Color.FromArgb(255, 119, 0, 17)
        Palette5(112) = Color.FromArgb(255, 119, 0, 0)
        Palette5(113) = Color.FromArgb(255, 119, 17, 0)
        Palette5(114) = Color.FromArgb(255, 119, 51, 0)
        Palette5(115) = Color.FromArgb(255, 119, 85, 0)
        Palette5(116) = Color.FromArgb(255, 119, 119, 0)
        Palette5(117) = Color.FromArgb(255, 85, 119, 0)
        Palette5(118) = Color.FromArgb(255, 51, 119, 0)
        Palette5(119) = Color.FromArgb(255, 17, 119, 0)
        Palette5(120) = Color.FromArgb(255, 0, 119, 0)
        Palette5(121) = Color.FromArgb(255, 0, 119, 17)
        Palette5(122) = Color.FromArgb(255, 0, 119, 51)
        Palette5(123) = Color.FromArgb(255, 0, 119, 85)
        Palette5(124) = Color.FromArgb(255, 0, 119, 119)
        Palette5(125) = Color.FromArgb(255, 0, 85, 119)
        Palette5(126) = Color.FromArgb(255, 0, 51, 119)
        Palette5(127) = Color.FromArgb(255, 0, 17, 119)
        Palette5(128) = Color.FromArgb(255, 51, 51, 119)
        Palette5(129) = Color.FromArgb(255, 68, 51, 119)
        Palette5(130) = Color.FromArgb(255, 85, 51, 119)
        Palette5(131) = Color.FromArgb(255, 102, 51, 119)
        Palette5(132) = Color.FromArgb(255, 119, 51, 119)
        Palette5(133) = Color.FromArgb(255, 119, 51, 102)
        Palette5(134) = Color.FromArgb(255, 119, 51, 85)
        Palette5(135) = Color.FromArgb(255, 119, 51, 68)
        Palette5(136) = Color.FromArgb(255, 119, 51, 51)
        Palette5(137) = Color.FromArgb(255, 119, 68, 51)
        Palette5(138) = Color.FromArgb(255, 119, 85, 51)
        Palette5(139) = Color.FromArgb(255, 119, 102, 51)
        Palette5(140) = Color.FromArgb(255, 119, 119, 51)
        Palette5(141) = Color.FromArgb(255, 102, 119, 51)
        Palette5(142) = Color.FromArgb(255, 85, 119, 51)
        Palette5(143) = Color.FromArgb(255, 68, 119, 51)
        Palette5(144) = Color.FromArgb(255, 51, 119, 51)
        Palette5(145) = Color.FromArgb(255, 51, 119, 68)
        Palette5(146) = Color.FromArgb(255, 51, 119, 85)
        Palette5(147) = Color.FromArgb(255, 51, 119, 102)
        Palette5(148) = Color.FromArgb(255, 51, 119, 119)
        Palette5(149) = Color.FromArgb(255, 51, 102, 119)
        Palette5(150) = Color.FromArgb(255, 51, 85, 119)
        Palette5(151) = Color.FromArgb(255, 51, 68, 119)
        Palette5(152) = Color.FromArgb(255, 68, 85, 119)
        Palette5(153) = Color.FromArgb(255, 85, 85, 119)
        Palette5(154) = Color.FromArgb(255, 96, 85, 119)
        Palette5(155) = Color.FromArgb(255, 102, 85, 119)
        Palette5(156) = Color.FromArgb(255, 119, 85, 102)
        Palette5(157) = Color.FromArgb(255, 119, 85, 96)
        Palette5(158) = Color.FromArgb(255, 119, 85, 85)
        Palette5(159) = Color.FromArgb(255, 119, 85, 85)
        Palette5(160) = Color.FromArgb(255, 0, 0, 0)
        Palette5(161) = Color.FromArgb(255, 0, 0, 0)
        Palette5(162) = Color.FromArgb(255, 0, 0, 0)
        Palette5(163) = Color.FromArgb(255, 0, 0, 0)
        Palette5(164) = Color.FromArgb(255, 0, 0, 0)
        Palette5(165) = Color.FromArgb(255, 0, 0, 0)
        Palette5(166) = Color.FromArgb(255, 0, 0, 0)
        Palette5(167) = Color.FromArgb(255, 0, 0, 0)
        Palette5(168) = Color.FromArgb(255, 0, 0, 0)
        Palette5(169) = Color.FromArgb(255, 0, 0, 0)
        Palette5(170) = Color.FromArgb(255, 0, 0, 0)
        Palette5(171) = Color.FromArgb(255, 0, 0, 0)
        Palette5(172) = Color.FromArgb(255, 0, 0, 0)
        Palette5(173) = Color.FromArgb(255, 0, 0, 0)
        Palette5(174) = Color.FromArgb(255, 0, 0, 0)
        Palette5(175) = Color.FromArgb(255, 0, 0, 0)
        Palette5(176) = Color.FromArgb(255, 0, 0, 0)
        Palette5(177) = Color.FromArgb(255, 4, 4, 4)
        Palette5(178) = Color.FromArgb(255, 8, 8, 8)
        Palette5(179) = Color.FromArgb(255, 12, 12, 12)
        Palette5(180) = Color.FromArgb(255, 16, 16, 16)
        Palette5(181) = Color.FromArgb(255, 20, 20, 20)
        Palette5(182) = Color.FromArgb(255, 24, 24, 24)
        Palette5(183) = Color.FromArgb(255, 28, 28, 28)
        Palette5(184) = Color.FromArgb(255, 32, 32, 32)
        Palette5(185) = Color.FromArgb(255, 36, 36, 36)
        Palette5(186) = Color.FromArgb(255, 40, 40, 40)
        Palette5(187) = Color.FromArgb(255, 44, 44, 44)
        Palette5(188) = Color.FromArgb(255, 48, 48, 48)
        Palette5(189) = Color.FromArgb(255, 52, 52, 52)
        Palette5(190) = Color.FromArgb(255, 56, 56, 56)
        Palette5(191) = Color.FromArgb(255, 60, 60, 60)
        Palette5(192) = Color.FromArgb(255, 64, 64, 64)
        Palette5(193) = Color.FromArgb(255, 68, 68, 68)
        Palette5(194) = Color.FromArgb(255, 72, 72, 72)
        Palette5(195) = Color.FromArgb(255, 76, 76, 76)
        Palette5(196) = Color.FromArgb(255, 80, 80, 80)
        Palette5(197) = Color.FromArgb(255, 84, 84, 84)
        Palette5(198) = Color.FromArgb(255, 88, 88, 88)
        Palette5(199) = Color.FromArgb(255, 92, 92, 92)
        Palette5(200) = Color.FromArgb(255, 96, 96, 96)
        Palette5(201) = Color.FromArgb(255, 100, 100, 100)
        Palette5(202) = Color.FromArgb(255, 104, 104, 104)
        Palette5(203) = Color.FromArgb(255, 108, 108, 108)
        Palette5(204) = Color.FromArgb(255, 112, 112, 112)
        Palette5(205) = Color.FromArgb(255, 116, 116, 116)
        Palette5(206) = Color.FromArgb(255, 120, 120, 120)
        Palette5(207) = Color.FromArgb(255, 124, 124, 124)
        Palette5(208) = Color.FromArgb(255, 128, 128, 128)
        Palette5(209) = Color.FromArgb(255, 132, 132, 132)
        Palette5(210) = Color.FromArgb(255, 136, 136, 136)
        Palette5(211) = Color.FromArgb(255, 140, 140, 140)
        Palette5(212) = Color.FromArgb(255, 144, 144, 144)
        Palette5(213) = Color.FromArgb(255, 148, 148, 148)
        Palette5(214) = Color.FromArgb(255, 152, 152, 152)
        Palette5(215) = Color.FromArgb(255, 156, 156, 156)
        Palette5(216) = Color.FromArgb(255, 160, 160, 160)
        Palette5(217) = Color.FromArgb(255, 164, 164, 164)
        Palette5(218) = Color.FromArgb(255, 168, 168, 168)
        Palette5(219) = Color.FromArgb(255, 172, 172, 172)
        Palette5(220) = Color.FromArgb(255, 176, 176, 176)
        Palette5(221) = Color.FromArgb(255, 180, 180, 180)
        Palette5(222) = Color.FromArgb(255, 184, 184, 184)
        Palette5(223) = Color.FromArgb(255, 188, 188, 188)
        Palette5(224) = Color.FromArgb(255, 192, 192, 192)
        Palette5(225) = Color.FromArgb(255, 196, 196, 196)
        Palette5(226) = Color.FromArgb(255, 200, 200, 200)
        Palette5(227) = Color.FromArgb(255, 204, 204, 204)
        Palette5(228) = Color.FromArgb(255, 208, 208, 208)
        Palette5(229) = Color.FromArgb(255, 212, 212, 212)
        Palette5(230) = Color.FromArgb(255, 216, 216, 216)
        Palette5(231) = Color.FromArgb(255, 220, 220, 220)
        Palette5(232) = Color.FromArgb(255, 224, 224, 224)
        Palette5(233) = Color.FromArgb(255, 228, 228, 228)
        Palette5(234) = Color.FromArgb(255, 232, 232, 232)
        Palette5(235) = Color.FromArgb(255, 236, 236, 236)
        Palette5(236) = Color.FromArgb(255, 240, 240, 240)
        Palette5(237) = Color.FromArgb(255, 244, 244, 244)
        Palette5(238) = Color.FromArgb(255, 248, 248, 248)
        Palette5(239) = Color.FromArgb(255, 252, 252, 252)
        Palette5(240) = Color.FromArgb(255, 255, 255, 255)
        Palette5(241) = Color.FromArgb(255, 255, 255, 255)
        Palette5(242) = Color.FromArgb(255, 255, 255, 255)
        Palette5(243) = Color.FromArgb(255, 255, 255, 255)
        Palette5(244) = Color.FromArgb(255, 255, 255, 255)
        Palette5(245) = Color.FromArgb(255, 255, 255, 255)
        Palette5(246) = Color.FromArgb(255, 255, 255, 255)
        Palette5(247) = Color.FromArgb(255, 255, 255, 255)
        Palette5(248) = Color.FromArgb(255, 255, 255, 255)
        Palette5(249) = Color.FromArgb(255, 255, 255, 255)
        Palette5(250) = Color.FromArgb(255, 255, 255, 255)
        Palette5(251) = Color.FromArgb(255, 255, 255, 255)
        Palette5(252) = Color.FromArgb(255, 255, 255, 255)
        Palette5(253) = Color.FromArgb(255, 255, 255, 255)
        Palette5(254) = Color.FromArgb(255, 255, 255, 255)
        Palette5(255) = Color.FromArgb(255, 255, 255, 255)

    End Sub

    ''' <summary>
    ''' Closing runs the FormClosing handler, which leaves remote mode and restores frmMain.
    ''' </summary>
    Private Sub ExitBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitBtn.Click
        'Close the form
        Me.Close()
    End Sub
End Class
