' Mirrors an instrument's screen over the serial port owned by frmMain, and forwards clicks and
' key presses back to it as single command bytes. On load the form disables frmMain, suspends its
' connection thread, builds a default palette and a 54-byte 24-bit BMP header in BitmapStream, and
' starts ComTimer; FormClosing reverses the disable and the suspension. Each timer tick reads one
' command byte and passes control to ReadFrame, ReadFile or LoadPalette. ReadFrame expands
' run-length pairs through the active palette into BitmapStream and reloads PictureBox1 from it.
' All serial traffic runs on the UI thread through SendByte and polling waits, and a failed write
' sets COMErrorFlag so the form closes without sending more.
Imports System.Threading
Imports System.IO


Public Class frmOVPVI

    ''' <summary>
    ''' Chooses the colour table ReadFrame uses: 0 for Palette, 1 for Palette1, 2 for Palette2. Any
    ''' other value makes ReadFrame advance through the pixels without writing them. TimerTick sets
    ''' it to 1 or 2 on 'H' and 'I' frames, and nothing shown sets it back to 0.
    ''' </summary>
    Public ActivePalette As Integer = 0
    ''' <summary>
    ''' Placeholder 240x320 bitmap shown on load and after reconnecting. ReadFrame never disposes it
    ''' when it replaces the picture, so it can be shown again.
    ''' </summary>
    Public image As New Bitmap(240, 320, Imaging.PixelFormat.Format24bppRgb)

    ''' <summary>
    ''' Colour tables indexed by the palette byte of each run. Each is declared with 257 slots (0 to
    ''' 256) but filled only at 0 to 255. Palette is filled by BuildPalette and the numbered tables
    ''' by LoadPalette.
    ''' </summary>
    Dim Palette(256) As Color
    Dim Palette1(256) As Color
    Dim Palette2(256) As Color
    Dim Palette3(256) As Color
    Dim Palette4(256) As Color
    Dim Palette5(256) As Color

    Dim CurrentScreen As Integer

    ''' <summary>
    ''' Set by SendByte or TimerTick when the port throws. The next tick then closes the form, and
    ''' FormClosing skips its final write.
    ''' </summary>
    Dim COMErrorFlag As Boolean = False
    ''' <summary>
    ''' Time at which ReadFrame began waiting for a frame's payload; ReadFrame shows the elapsed
    ''' milliseconds in Label1.
    ''' </summary>
    Dim MasterTimer As Date
    ''' <summary>
    ''' Holds 230454 bytes, because VB array bounds are inclusive, which matches the header plus
    ''' pixel size. Only its Length is read, as the upper limit on an incoming frame's payload.
    ''' </summary>
    Dim Bitmap(230453) As Byte

    Dim Model As Integer
    Dim Version As Integer
    Dim UsingErrorCheck As Boolean = False

    ''' <summary>
    ''' In-memory BMP kept for the life of the form. BuildBitmapHeader fills bytes 0 to 53, and
    ''' ReadFrame overwrites pixel bytes 54 to 230453 in place, so pixels a short frame doesn't
    ''' reach keep the previous frame's colours. The displayed Image is created from this stream.
    ''' </summary>
    Dim BitmapStream As IO.MemoryStream = New IO.MemoryStream
    ''' <summary>
    ''' True while the form is in the compact 240x320 layout, which a non-left click on the picture
    ''' toggles.
    ''' </summary>
    Dim Minimized As Boolean = False

    Public Const SCREEN_SCAN = 0
    Public Const SCREEN_EVENT = 1
    Public Const SCREEN_FILE = 2
    Public Const SCREEN_LTS = 3

    ''' <summary>
    ''' Hit-test message and result codes that WndProc uses so the borderless form can be dragged by
    ''' its body.
    ''' </summary>
    Private Const WM_NCHITTEST As Integer = &H84
    Private Const HTCLIENT As Integer = &H1
    Private Const HTCAPTION As Integer = &H2


    ''' <summary>
    ''' Makes the client area behave like a title bar except over the drawn buttons. The form can
    ''' then be moved by dragging anywhere else, while clicks on the buttons still reach FormClick.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim position As Point

        'DONT ASK ME HOW THIS WORKS. Seriously, I dont know.
        Select Case m.Msg
            Case WM_NCHITTEST
                ' LParam packs screen X and Y as signed 16-bit values. Masking, flipping the sign
                ' bit and subtracting &H8000 sign-extends them: &HFFFE becomes &H7FFE - &H8000 =
                ' -2, which matters on monitors to the left of or above the primary one.
                position.X = CInt((m.LParam.ToInt64() And &HFFFFL) Xor &H8000L) - &H8000
                position.Y = CInt(((m.LParam.ToInt64() >> 16) And &HFFFFL) Xor &H8000L) - &H8000
                position = PointToClient(position)
                ' The default handler runs first so its answer can be inspected. Only a plain
                ' HTCLIENT result is rewritten, which leaves borders and other zones untouched.
                MyBase.WndProc(m)
                ' These rectangles repeat, in the same order, the button areas tested in
                ' FormClick, plus the bottom-right corner. If one list is edited without the
                ' other, a button drags the form instead of clicking, or a dead spot stops
                ' dragging. Bounds are exclusive on both sides.
                If Not (position.X > 246 And position.X < 322 And position.Y > 356 And position.Y < 393) Then

                    If Not (position.X > 30 And position.X < 107 And position.Y > 355 And position.Y < 393) Then

                        If Not (position.X > 269 And position.X < 346 And position.Y > 420 And position.Y < 457) Then

                            If Not (position.X > 7 And position.X < 83 And position.Y > 419 And position.Y < 456) Then

                                If Not (position.X > 247 And position.X < 322 And position.Y > 485 And position.Y < 522) Then

                                    If Not (position.X > 30 And position.X < 106 And position.Y > 485 And position.Y < 522) Then

                                        If Not (position.X > 140 And position.X < 213 And position.Y > 404 And position.Y < 478) Then

                                            If Not (position.X > 134 And position.X < 220 And position.Y > 361 And position.Y < 396) Then

                                                If Not (position.X > 133 And position.X < 220 And position.Y > 483 And position.Y < 520) Then

                                                    If Not (position.X > 96 And position.X < 132 And position.Y > 397 And position.Y < 484) Then

                                                        If Not (position.X > 221 And position.X < 258 And position.Y > 397 And position.Y < 484) Then

                                                            ' HTCLIENT becomes HTCAPTION only when the point
                                                            ' falls inside none of the areas.
                                                            If Not (position.X > 208 And position.Y > 543) Then

                                                                If m.Result = CType(HTCLIENT, IntPtr) Then

                                                                    m.Result = CType(HTCAPTION, IntPtr)
                                                                End If
                                                                ' Ends handling of this message; the base handler
                                                                ' has already run for it above.
                                                                Exit Select
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            ' Every other message goes to the default handler unchanged.
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Sets up the session in a fixed order. It blocks frmMain, prepares the palette and BMP
    ''' header, starts polling, and suspends frmMain's connection thread before talking to the
    ''' instrument. Any missing reply closes the form, and FormClosing reverses the setup.
    ''' </summary>
    Private Sub frmVirtualScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        frmMain.Enabled = False

        PictureBox1.Image = image

        BuildPalette()
        BuildBitmapHeader()

        ComTimer.Start()

        ' Shows the port speed rounded down to whole kilobits; 115200 baud gives Floor(115.2) =
        ' 115, shown as 115kb/s.
        AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString & "kb/s"

        ' FormClosing resumes this thread, so every exit from the form, including the early Close
        ' calls below, pairs with this Suspend.
        frmMain.ConnectionManagerThread.Suspend()

        SendByte(&H3) 'ENABLE VIRTUAL SCREEN AND PAUSE NORMAL ADC GENERATION

        ' One reply byte within a second acknowledges the command. Its value isn't checked, and
        ' ReadExisting below discards it.
        If WaitForBytesWithTimeout(1, 1000) = False Then
            Me.Close()
            Exit Sub
        End If

        frmMain.SerialPort1.ReadExisting()

        SendByte(&HCB) 'GET MODEL AND VERSION

        ' The reply is four bytes: a leading byte, the model byte, then a big-endian 16-bit
        ' version.
        If WaitForBytesWithTimeout(4, 1000) = False Then
            Me.Close()
            Exit Sub
        End If

        ' The second read overwrites the first, so Model keeps the second byte of the reply.
        Model = frmMain.SerialPort1.ReadByte()
        Model = frmMain.SerialPort1.ReadByte()
        ' Version is assembled high byte first; bytes &H01 and &H02 give 258.
        Version = frmMain.SerialPort1.ReadByte()
        Version <<= 8
        Version = Version Or frmMain.SerialPort1.ReadByte()
        ' Drops anything after the four reply bytes, so the next byte TimerTick reads starts a new
        ' message.
        frmMain.SerialPort1.ReadExisting()

        SendByte(30)

    End Sub

    ''' <summary>
    ''' Sends &amp;H4, the same byte DisconnectBtn sends when disconnecting, unless the port has
    ''' already failed. It then re-enables frmMain and resumes the thread that Load suspended.
    ''' </summary>
    Private Sub frmVirtualScreen_Close(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' Skipping the write after a port error stops SendByte from failing again and calling
        ' Close while the form is already closing.
        If COMErrorFlag = False Then SendByte(&H4)

        frmMain.Enabled = True
        frmMain.ConnectionManagerThread.Resume()

    End Sub

    ''' <summary>
    ''' Polls the port once per tick and handles at most one message, dispatching on a single
    ''' command byte. Bytes after the first are read with ReadByte, which waits for data, so the
    ''' rest of a message is expected to follow closely.
    ''' </summary>
    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComTimer.Tick

        'CHECK FOR PORT ERROR
        If COMErrorFlag Then

            Close()
            Exit Sub

        End If

        Dim b As Integer

        'CHECK FOR DATA
        Try
            If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub

            ' A backlog above 100000 bytes is thrown away to resynchronise, and the tick ends if
            ' nothing is left.
            If frmMain.SerialPort1.BytesToRead > 100000 Then
                frmMain.SerialPort1.ReadExisting()
                If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
            End If

        Catch ex As Exception

            ' Losing the port while checking BytesToRead is treated like a write failure: the flag
            ' is set so FormClosing sends nothing, then the form closes.
            COMErrorFlag = True
            Close()
            Exit Sub

        End Try

        ' Command byte: 'F', 'G', 'H' and 'I' announce frames, 'D' a file and 'P' a palette; any
        ' other byte is discarded with the rest of the buffer.
        b = frmMain.SerialPort1.ReadByte()

        ' 'F' draws with whichever palette ActivePalette last held.
        If b = &H46 Then

            'BYTE 'F' - DATA FRAME WITHOUT ERROR COUNTER
            UsingErrorCheck = False

            ' The wait cursor covers ReadFrame's blocking wait. ReadFrame's early exits still
            ' return here, so the arrow is always restored.
            Cursor = Cursors.WaitCursor

            ReadFrame()

            Cursor = Cursors.Arrow

        ElseIf b = &H47 Then

            'BYTE 'G' - DATA FRAME WITH ERROR COUNTER
            UsingErrorCheck = True

            Cursor = Cursors.WaitCursor

            ReadFrame()

            Cursor = Cursors.Arrow

            ' Cleared after the frame so the flag is true only while a checksummed frame is being
            ' read.
            UsingErrorCheck = False

        ElseIf b = &H48 Then

            'BYTE 'H' - DATA FRAME WITH ERROR COUNTER FOR PALETTE 1
            ActivePalette = 1
            ' 'H' switches ActivePalette to 1 for this frame and for every later 'F' or 'G' frame;
            ' it isn't restored afterwards.
            UsingErrorCheck = True

            Cursor = Cursors.WaitCursor

            ReadFrame()

            Cursor = Cursors.Arrow

            UsingErrorCheck = False

        ElseIf b = &H49 Then

            'BYTE 'I' - DATA FRAME WITH ERROR COUNTER FOR PALETTE 2
            ActivePalette = 2
            ' Same as 'H', but selects Palette2.
            UsingErrorCheck = True

            Cursor = Cursors.WaitCursor

            ReadFrame()

            Cursor = Cursors.Arrow

            UsingErrorCheck = False

        ElseIf b = &H44 Then

            'BYTE 'D', DATA FILE RECEIVED

            ReadFile()


        ElseIf b = &H50 Then


            ' A palette upload is 'P', 'A', 'L', then a palette number from 1 to 5, then 768
            ' colour bytes. If a byte doesn't match, the leftover bytes reach later ticks as
            ' unknown commands and are discarded there.
            b = frmMain.SerialPort1.ReadByte()

            If b = &H41 Then
                b = frmMain.SerialPort1.ReadByte()
                If b = &H4C Then

                    b = frmMain.SerialPort1.ReadByte()

                    ' Each palette is read in full before its reply byte goes out. A number
                    ' outside 1 to 5 loads nothing and sends no reply.
                    If b = &H1 Then LoadPalette(1) : SendByte(&H1F)
                    If b = &H2 Then LoadPalette(2) : SendByte(&H20)
                    If b = &H3 Then LoadPalette(3) : SendByte(&H21)
                    If b = &H4 Then LoadPalette(4) : SendByte(&H22)
                    If b = &H5 Then LoadPalette(5) : SendByte(&HC8)

                End If
            End If

        Else

            ' Unknown command: drop everything buffered so the next tick starts at a fresh
            ' message.
            frmMain.SerialPort1.ReadExisting()
            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Waits up to 3 seconds for a 6-byte header, then up to 2 seconds for the whole payload, and
    ''' discards all of it without drawing. Returns True only if both waits finished in time.
    ''' </summary>
    Private Function ReadFrameTest() As Boolean

        Dim Length As Integer

        Dim TimeoutTimer As Date = Now.AddSeconds(3)

        While frmMain.SerialPort1.BytesToRead < 6

            If Now > TimeoutTimer Then Return (False)

        End While


        'CHECK HEADER
        If frmMain.SerialPort1.ReadByte = &H47 Then

            ' After a 'G' byte, three more bytes are skipped, matching the marker and 16-bit
            ' checksum that ReadFrame reads. Any other first byte is consumed anyway, and the
            ' length starts at the next byte.
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()
            frmMain.SerialPort1.ReadByte()

        End If

        ' Payload length is a big-endian 32-bit value; bytes 00 00 01 2C give 300.
        Length = frmMain.SerialPort1.ReadByte
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte

        TimeoutTimer = Now.AddSeconds(2)


        While frmMain.SerialPort1.BytesToRead < Length
            If Now > TimeoutTimer Then Return (False)
        End While

        ' Everything that has arrived, including any bytes past Length, is discarded.
        frmMain.SerialPort1.BaseStream.Flush()
        frmMain.SerialPort1.ReadExisting()

        Return (True)

    End Function

    ''' <summary>
    ''' Reads one frame after its command byte: an optional &amp;HFF marker and 16-bit checksum, a
    ''' 32-bit length, then that many bytes of (count, palette index) pairs. A rejected frame sends
    ''' &amp;HC8, the byte ForceUpdateBtn sends, and leaves the picture unchanged. Accepted pixels
    ''' are written into BitmapStream, and the picture is rebuilt from it.
    ''' </summary>
    Private Sub ReadFrame()

        Dim ByteCounter As Integer = 0
        Dim NextByteCount As Integer = 0
        Dim NextByteData As Integer = 0
        Dim Length As Integer
        Dim Counter As Integer = 0
        Dim Timer As Date
        Dim Elapsed As TimeSpan
        Dim ContinueFor As Integer = 0

        Dim ErrorCount As Integer = 0
        Dim Checksum As Integer = 0

        If UsingErrorCheck Then

            ' A checksummed frame must start with &HFF. Anything else aborts before the length is
            ' read, leaving the rest in the buffer.
            If frmMain.SerialPort1.ReadByte <> &HFF Then

                SendByte(&HC8)

                Exit Sub

            End If

            ' Checksum is big-endian; &H01 &H01 gives 257.
            Checksum = frmMain.SerialPort1.ReadByte
            Checksum <<= 8
            Checksum = Checksum Or frmMain.SerialPort1.ReadByte

        End If

        ' Length is big-endian 32-bit. A top byte of &H80 or more makes it negative, which the
        ' range check below rejects.
        Length = frmMain.SerialPort1.ReadByte
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte

        ' Caps the payload at Bitmap.Length (230454) bytes, the size of a whole uncompressed
        ' frame.
        If Length < 0 Or Length > Bitmap.Length Then

            SendByte(&HC8)

            Exit Sub

        End If

        ' The VB upper bound is inclusive, so data has Length + 1 slots. If Length is odd, the
        ' last count byte pairs with that extra zero slot.
        Dim data(Length) As Byte

        ' The 500 ms limit is an idle timeout. It restarts whenever BytesToRead grows, so a slow
        ' but steady transfer can take any amount of time, while a stalled one aborts 500 ms after
        ' the last new byte.
        Timer = Now.AddMilliseconds(500)

        MasterTimer = Now

        While frmMain.SerialPort1.BytesToRead < Length

            ' ContinueFor holds the highest buffered count seen so far, so only growth counts as
            ' progress.
            If frmMain.SerialPort1.BytesToRead > ContinueFor Then

                ContinueFor = frmMain.SerialPort1.BytesToRead
                Timer = Now.AddMilliseconds(500)

            Else

                If Now > Timer Then

                    SendByte(&HC8)

                    Exit Sub

                End If

            End If

        End While

        Elapsed = Now.Subtract(MasterTimer)
        ' Reports how long the payload took to arrive, for example "412ms @ 115kb/s".
        Label1.Text = Math.Floor(Elapsed.TotalMilliseconds).ToString & "ms @ " & Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString & "kb/s"

        Dim NumBytes As Integer = 0
        ' Read can return fewer bytes than asked for, so it repeats until Length bytes are copied.
        ' The wait above has already confirmed they are buffered.
        Do While NumBytes < Length
            NumBytes += frmMain.SerialPort1.Read(data, NumBytes, Length - NumBytes)
        Loop

        If UsingErrorCheck Then

            ' The checksum is the plain sum of the payload bytes modulo 65536; bytes &HFF and &H02
            ' sum to 257 = &H0101.
            For q = 0 To Length - 1

                ErrorCount += data(q)

            Next

            ErrorCount = ErrorCount Mod 65536

            ' A mismatch rejects the whole frame before any pixel is written.
            If ErrorCount <> Checksum Then

                SendByte(&HC8)

                Exit Sub

            End If

        End If

        ' Counter starts at the last byte of the 230454-byte BMP and moves backwards three bytes
        ' per pixel. Red is written at Counter, green at Counter-1 and blue at Counter-2, which
        ' gives the blue-green-red order of 24-bit BMP pixels.
        Counter = 230453

        ' Each pair is a run length followed by a palette index; a count of 0 writes nothing.
        While ByteCounter < Length

            NextByteCount = data(ByteCounter)
            ByteCounter += 1
            NextByteData = data(ByteCounter)
            ByteCounter += 1

            For y = 1 To NextByteCount

                If ActivePalette = 0 Then

                    ' Seeking past the end of a MemoryStream and writing extends it and zero-fills
                    ' the gap. The first frame therefore grows BitmapStream from the 54-byte
                    ' header to full size.
                    BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(NextByteData).ToArgb >> 16) And &HFF)

                    BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette(NextByteData).ToArgb >> 8) And &HFF)

                    BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte(Palette(NextByteData).ToArgb And &HFF)

                ElseIf ActivePalette = 1 Then

                    BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(NextByteData).ToArgb >> 16) And &HFF)

                    BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette1(NextByteData).ToArgb >> 8) And &HFF)

                    BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte(Palette1(NextByteData).ToArgb And &HFF)

                ElseIf ActivePalette = 2 Then

                    BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(NextByteData).ToArgb >> 16) And &HFF)

                    BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte((Palette2(NextByteData).ToArgb >> 8) And &HFF)

                    BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
                    BitmapStream.WriteByte(Palette2(NextByteData).ToArgb And &HFF)

                End If

                ' One pixel is done. A full frame of 240 x 320 = 76800 pixels uses 230400 bytes,
                ' which leaves Counter at 230453 - 230400 = 53.
                Counter -= 3

                ' Below 54, the next write would land in the header. Exit While stops at that
                ' point and ignores any remaining pairs.
                If Counter < 54 Then Exit While

            Next

        End While

        ' The previous Image is kept so it can be disposed after the new one is assigned.
        Dim OldImage As System.Drawing.Image = PictureBox1.Image
        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        ' The stream is rewound so FromStream parses the header from byte 0. BMP rows are stored
        ' bottom-up, so the first pixel written, at the end of the stream, appears at the
        ' top-right. FlipX then moves the instrument's first pixel to the top-left.
        PictureBox1.Image = Image.FromStream(BitmapStream)
        PictureBox1.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        ' The placeholder bitmap is skipped because DisconnectBtn_Click shows it again.
        If OldImage IsNot Nothing AndAlso OldImage IsNot image Then OldImage.Dispose()

    End Sub

    ''' <summary>
    ''' Receives a data block after 'D': a 16-bit length and checksum, then the payload. The payload
    ''' is written to a file only when its byte sum modulo 65536 matches the checksum. The file is
    ''' created, truncating any earlier one, before anything is read, so a failed transfer leaves it
    ''' empty.
    ''' </summary>
    Private Sub ReadFile()

        Dim Length As Integer
        Dim Checksum As Integer
        Dim Count As Integer
        Dim Timer As Date

        Dim ErrorCount As Integer = 0

        Dim Stream As FileStream = New FileStream("C:\test.001", System.IO.FileMode.Create)

        Try

        'READ DATA LENGTH
        Length = frmMain.SerialPort1.ReadByte()
        ' Length and checksum are both big-endian 16-bit; &H1F &HC0 gives 8128.
        Length <<= 8
        Length = Length Or frmMain.SerialPort1.ReadByte()

        Dim data(Length) As Byte

        'READ CHECKSUM
        Checksum = frmMain.SerialPort1.ReadByte()
        Checksum <<= 8
        Checksum = Checksum Or frmMain.SerialPort1.ReadByte()

        ' Same idle timeout as ReadFrame: 500 ms without new bytes aborts and closes the file.
        ' Count starts at 0 as an unassigned Integer.
        Timer = Now.AddMilliseconds(500)

        While frmMain.SerialPort1.BytesToRead < Length

            If frmMain.SerialPort1.BytesToRead > Count Then

                Count = frmMain.SerialPort1.BytesToRead
                Timer = Now.AddMilliseconds(500)

            Else

                If Now > Timer Then

                    ' Exit Sub inside Try still runs the Finally block, which closes the stream
                    ' again.
                    Stream.Close()
                    Exit Sub

                End If

            End If

        End While

        Dim NumBytes As Integer = 0
        Do While NumBytes < Length
            NumBytes += frmMain.SerialPort1.Read(data, NumBytes, Length - NumBytes)
        Loop

        'CHECK ERROR INTEGRITY

        For q = 0 To Length - 1

            ErrorCount += data(q)

        Next

        ErrorCount = ErrorCount Mod 65536

        If ErrorCount <> Checksum Then
            Stream.Close()
            Exit Sub
        End If

        ' Writes the first 8128 bytes of data, whatever Length was.
        Stream.Write(data, 0, 8128)

        Stream.Close()

        Finally
            ' Runs on every way out of the Try, including the early returns and exceptions, so the
            ' file handle is released.
            Stream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' A left click inside the 240x320 picture sends the clicked position to the instrument. Any
    ''' other button toggles between the full skin layout and a compact picture-only window.
    ''' </summary>
    Private Sub ScreenClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureBox1.MouseClick

        ' The position comes from the current cursor rather than from e.Location, converted to
        ' PictureBox1 coordinates.
        Dim p As Point = PictureBox1.PointToClient(Cursor.Position)

        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' Bounds are inclusive, so X = 240 and Y = 320 are still sent.
            If p.X < 0 Or p.X > 240 Then Exit Sub
            If p.Y < 0 Or p.Y > 320 Then Exit Sub

            ' Clears pending input so the one-byte replies below aren't confused with frame data.
            frmMain.SerialPort1.BaseStream.Flush()
            frmMain.SerialPort1.ReadExisting()

            ' Command 18 is followed by X and Y as big-endian 16-bit values. Each byte is sent
            ' only after the instrument answers the previous one, and no answer within a second
            ' drops the rest of the click. X = 200 is sent as 0, then 200.
            SendByte(18)

            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()

            SendByte(p.X >> 8)

            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()

            SendByte(p.X And &HFF)

            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()

            SendByte(p.Y >> 8)

            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub
            frmMain.SerialPort1.ReadExisting()

            SendByte(p.Y And &HFF)

        Else

            ' Compact mode shrinks the window to the picture, hides the toolbar, PictureBox2 and
            ' frmMain, and gives the window a normal border. The other branch restores the 360x600
            ' borderless skin, with the picture at (58, 23) and frmMain visible again.
            If Minimized = False Then
                Minimized = True
                Me.Size = New Size(240, 320)
                PictureBox1.Location = New Point(0, 0)
                ToolStrip1.Visible = False
                PictureBox2.Visible = False
                frmMain.Visible = False
                FormBorderStyle = FormBorderStyle.FixedSingle
            Else
                FormBorderStyle = FormBorderStyle.None
                Minimized = False
                Me.Size = New Size(360, 600)
                PictureBox1.Location = New Point(58, 23)
                ToolStrip1.Visible = True
                PictureBox2.Visible = True
                frmMain.Visible = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Maps a click on the form skin to a single command byte by testing fixed rectangles in form
    ''' client coordinates. One rectangle calls Shutdown instead of sending a byte. All bounds are
    ''' exclusive and every rectangle is tested, so a click on an edge sends nothing.
    ''' </summary>
    Private Sub FormClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click

        Dim p As Point = Me.PointToClient(Cursor.Position)

        If p.X > 246 And p.X < 322 And p.Y > 356 And p.Y < 393 Then
            SendByte(249)
        End If

        If p.X > 30 And p.X < 107 And p.Y > 355 And p.Y < 393 Then
            SendByte(250)
        End If

        If p.X > 269 And p.X < 346 And p.Y > 420 And p.Y < 457 Then
            SendByte(251)
        End If

        If p.X > 7 And p.X < 83 And p.Y > 419 And p.Y < 456 Then
            SendByte(252)
        End If

        If p.X > 247 And p.X < 322 And p.Y > 485 And p.Y < 522 Then
            SendByte(254)
        End If

        If p.X > 30 And p.X < 106 And p.Y > 485 And p.Y < 522 Then
            Shutdown()
        End If

        If p.X > 140 And p.X < 213 And p.Y > 404 And p.Y < 478 Then
            SendByte(248)
        End If

        If p.X > 134 And p.X < 220 And p.Y > 361 And p.Y < 396 Then
            SendByte(244)
        End If

        If p.X > 133 And p.X < 220 And p.Y > 483 And p.Y < 520 Then
            SendByte(245)
        End If

        If p.X > 96 And p.X < 132 And p.Y > 397 And p.Y < 484 Then
            SendByte(246)
        End If

        If p.X > 221 And p.X < 258 And p.Y > 397 And p.Y < 484 Then
            SendByte(247)
        End If

        ' The bottom-right region has no right or bottom limit.
        If p.X > 208 And p.Y > 543 Then
            SendByte(206)
        End If

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts send the same bytes as the skin areas. The arrow keys match the four
    ''' rectangles around the centre, Enter matches the centre one, and M, Space, Z, A and S match
    ''' the side areas. The paging, Home and End keys are listed but do nothing.
    ''' </summary>
    Private Sub KeyHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.Down
                SendByte(245)
            Case Keys.Up
                SendByte(244)
            Case Keys.Left
                SendByte(246)
            Case Keys.Right
                SendByte(247)
            Case Keys.Enter
                SendByte(248)
            Case Keys.M
                SendByte(252)
            Case Keys.Space
                SendByte(250)
            Case Keys.Z
                SendByte(249)
            Case Keys.A
                SendByte(251)
            Case Keys.S
                SendByte(254)
            Case Keys.PageDown, Keys.PageUp, Keys.End, Keys.Home
        End Select

    End Sub

    ''' <summary>
    ''' Sends &amp;HC8, the same byte ReadFrame sends after rejecting a frame.
    ''' </summary>
    Private Sub ForceUpdateBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ForceUpdateBtn.Click

        SendByte(&HC8)

    End Sub

    ''' <summary>
    ''' Toggles according to the button's own caption. Disconnecting sends 4 and blanks the picture.
    ''' Reconnecting sends 3, as Load does, restores the placeholder and then sends &amp;HC8.
    ''' </summary>
    Private Sub DisconnectBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DisconnectBtn.Click

        If DisconnectBtn.Text = "Disconnect" Then

            SendByte(4)
            PictureBox1.Image = Nothing
            DisconnectBtn.Text = "Connect"
        Else
            SendByte(3)
            PictureBox1.Image = image
            DisconnectBtn.Text = "Disconnect"
            SendByte(&HC8)
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation, with No as the default. On Yes it sends 1, waits up to a second for
    ''' any reply, then sends &amp;HFF and closes. If no reply arrives, the form stays open and
    ''' &amp;HFF isn't sent.
    ''' </summary>
    Private Sub Shutdown()

        If MessageBox.Show("Once shut down the instrument CANNOT be restarted remotely. Are you sure you want to shut down the instrument?",
                        "Confirm Shutdown",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Exclamation,
                        MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

            SendByte(1)

            If WaitForBytesWithTimeout(1, 1000) = False Then Exit Sub

            SendByte(&HFF)
            Close()

        End If

    End Sub

    ''' <summary>
    ''' Writes exactly one byte; the array has two slots, but only index 0 is sent. Callers pass
    ''' Integer values such as p.X &gt;&gt; 8, which are narrowed to Byte and so must fit in 0 to
    ''' 255. On failure the flag is set before Close, so FormClosing doesn't write again.
    ''' </summary>
    Private Sub SendByte(ByVal data As Byte)

        Dim b(1) As Byte

        b(0) = data

        Try

            frmMain.SerialPort1.Write(b, 0, 1)
            frmMain.SerialPort1.BaseStream.Flush()

        Catch ex As Exception

            COMErrorFlag = True
            Me.Close()
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Busy-waits on the UI thread until at least `bytes` bytes are buffered, and returns False
    ''' once msTimeout milliseconds have passed. It reads nothing, so callers consume or discard the
    ''' bytes themselves. The window doesn't repaint during the wait.
    ''' </summary>
    Private Function WaitForBytesWithTimeout(ByVal bytes As Integer, ByVal msTimeout As Integer) As Boolean

        Dim Timer As Date = Now.AddMilliseconds(msTimeout)

        While frmMain.SerialPort1.BytesToRead < bytes

            If Now > Timer Then Return (False)

        End While

        Return (True)

    End Function

    ''' <summary>
    ''' Reads 256 red, green, blue triples (768 bytes) in order and stores them as opaque colours in
    ''' the table chosen by num. num is untyped and compared with 1 to 5, so any other value still
    ''' consumes the bytes but keeps nothing.
    ''' </summary>
    Private Sub LoadPalette(ByVal num)

        Dim r, g, b As Integer

        For q = 0 To 255

            r = frmMain.SerialPort1.ReadByte()
            g = frmMain.SerialPort1.ReadByte()
            b = frmMain.SerialPort1.ReadByte()

            If num = 1 Then Palette1(q) = Color.FromArgb(255, r, g, b)
            If num = 2 Then Palette2(q) = Color.FromArgb(255, r, g, b)
            If num = 3 Then Palette3(q) = Color.FromArgb(255, r, g, b)
            If num = 4 Then Palette4(q) = Color.FromArgb(255, r, g, b)
            If num = 5 Then Palette5(q) = Color.FromArgb(255, r, g, b)

        Next

    End Sub

    ''' <summary>
    ''' Writes the 54-byte BMP header at the start of BitmapStream: a 14-byte file header followed
    ''' by a 40-byte info header, all little-endian. With 240 x 3 = 720 bytes per row, already a
    ''' multiple of 4, the pixel rows need no padding.
    ''' </summary>
    Private Sub BuildBitmapHeader()

        ' 3 bytes per pixel = 230400 + 54 = 230454 bytes per frame

        BitmapStream.Seek(0, IO.SeekOrigin.Begin)
        ' BYTE FILE HEADER
        BitmapStream.WriteByte(AscW("B"))
        BitmapStream.WriteByte(AscW("M"))

        ' DWORD BYTES IN FILE
        BitmapStream.WriteByte(&H36)
        ' Together with the &H36 above, these bytes give the little-endian file size &H038436 =
        ' 230454.
        BitmapStream.WriteByte(&H84)
        BitmapStream.WriteByte(&H3)
        BitmapStream.WriteByte(&H0)

        ' SKIP SOME BYTES - UNUSED
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

        ' DWORD OFFSET OF START OF PIXELS - ONLY 1 WORD WIDTH - RIGHT HAND SIDE
        BitmapStream.WriteByte(&H36)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

        ' DWORD BYTES IN DIB HEADER - ONLY 1 WORD WIDTH - RIGHT HAND SIDE
        BitmapStream.WriteByte(&H28)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

        ' DWORD IMAGE WIDTH IN PIXELS - ONLY 1 WORD WIDTH - RIGHT HAND SIDE
        BitmapStream.WriteByte(&HF0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

        ' DWORD IMAGE HEIGHT IN PIXELS - ONLY 1 WORD WIDTH - RIGHT HAND SIDE
        BitmapStream.WriteByte(&H40)
        ' Height &H140 = 320. A positive height means rows are stored bottom-up, which ReadFrame's
        ' backward writing depends on.
        BitmapStream.WriteByte(&H1)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

        ' WORD NUMBER OF PLANES
        BitmapStream.WriteByte(&H1)
        BitmapStream.WriteByte(&H0)

        ' WORD BIT DEPTH
        BitmapStream.WriteByte(&H18)
        BitmapStream.WriteByte(&H0)

        ' DWORD COMPRESSION - NOT USED
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)
        BitmapStream.WriteByte(&H0)

        ' DWORD IMAGE SIZE IN BYTES
        BitmapStream.WriteByte(&H0)
        ' Together with the &H0 above, these bytes give an image size of &H038400 = 230400 bytes.
        BitmapStream.WriteByte(&H84)
        BitmapStream.WriteByte(&H3)
        BitmapStream.WriteByte(&H0)

        'SKIP ALOT OF BYTES - UNUSED
        BitmapStream.WriteByte(&H0)
        ' The remaining 16 bytes complete the 40-byte info header and are left at zero.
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
    ''' Fills the built-in table used when ActivePalette is 0. Indices 160 to 176 are black, 177 to
    ''' 239 form a grey ramp rising by 4 per index, and 240 to 255 are white.
    ''' </summary>
    Private Sub BuildPalette()

        Palette(0) = Color.FromArgb(255, &H0, &H0, &H0) : Palette(1) = Color.FromArgb(255, &HFF, &H0, &H0) : Palette(2) = Color.FromArgb(255, &HFF, &HFF, &H0) : Palette(3) = Color.FromArgb(255, &H0, &HFF, &H0) : Palette(4) = Color.FromArgb(255, &H0, &HFF, &HFF) : Palette(5) = Color.FromArgb(255, &H0, &H0, &HFF) : Palette(6) = Color.FromArgb(255, &HFF, &H0, &HFF) : Palette(7) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(8) = Color.FromArgb(255, &HE0, &H0, &H0) : Palette(9) = Color.FromArgb(255, &HC0, &H0, &H0) : Palette(10) = Color.FromArgb(255, &HC0, &HC0, &H0) : Palette(11) = Color.FromArgb(255, &H0, &HC0, &H0) : Palette(12) = Color.FromArgb(255, &H0, &HC0, &HC0) : Palette(13) = Color.FromArgb(255, &H0, &H0, &HC0) : Palette(14) = Color.FromArgb(255, &HC0, &H0, &HC0) : Palette(15) = Color.FromArgb(255, &HFF, &H80, &H0)
        Palette(16) = Color.FromArgb(255, &H0, &H0, &H0) : Palette(17) = Color.FromArgb(255, &H11, &H11, &H11) : Palette(18) = Color.FromArgb(255, &H22, &H22, &H22) : Palette(19) = Color.FromArgb(255, &H33, &H33, &H33) : Palette(20) = Color.FromArgb(255, &H44, &H44, &H44) : Palette(21) = Color.FromArgb(255, &H55, &H55, &H55) : Palette(22) = Color.FromArgb(255, &H66, &H66, &H66) : Palette(23) = Color.FromArgb(255, &H77, &H77, &H77)
        Palette(24) = Color.FromArgb(255, &H88, &H88, &H88) : Palette(25) = Color.FromArgb(255, &H99, &H99, &H99) : Palette(26) = Color.FromArgb(255, &HAA, &HAA, &HAA) : Palette(27) = Color.FromArgb(255, &HBB, &HBB, &HBB) : Palette(28) = Color.FromArgb(255, &HCC, &HCC, &HCC) : Palette(29) = Color.FromArgb(255, &HDD, &HDD, &HDD) : Palette(30) = Color.FromArgb(255, &HEE, &HEE, &HEE) : Palette(31) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(32) = Color.FromArgb(255, &H0, &H0, &HFF) : Palette(33) = Color.FromArgb(255, &H44, &H0, &HFF) : Palette(34) = Color.FromArgb(255, &H77, &H0, &HFF) : Palette(35) = Color.FromArgb(255, &HBB, &H0, &HFF) : Palette(36) = Color.FromArgb(255, &HFF, &H0, &HFF) : Palette(37) = Color.FromArgb(255, &HFF, &H0, &H0) : Palette(38) = Color.FromArgb(255, &HFF, &H0, &H0) : Palette(39) = Color.FromArgb(255, &HFF, &H0, &H0)
        Palette(40) = Color.FromArgb(255, &HFF, &H0, &H0) : Palette(41) = Color.FromArgb(255, &HFF, &H44, &H0) : Palette(42) = Color.FromArgb(255, &HFF, &H77, &H0) : Palette(43) = Color.FromArgb(255, &HFF, &HBB, &H0) : Palette(44) = Color.FromArgb(255, &HFF, &HFF, &H0) : Palette(45) = Color.FromArgb(255, &HBB, &HFF, &H0) : Palette(46) = Color.FromArgb(255, &H77, &HFF, &H0) : Palette(47) = Color.FromArgb(255, &H44, &HFF, &H0)
        Palette(48) = Color.FromArgb(255, &H0, &HFF, &H0) : Palette(49) = Color.FromArgb(255, &H0, &HFF, &H44) : Palette(50) = Color.FromArgb(255, &H0, &HFF, &H77) : Palette(51) = Color.FromArgb(255, &H0, &HFF, &HBB) : Palette(52) = Color.FromArgb(255, &H0, &HFF, &HFF) : Palette(53) = Color.FromArgb(255, &H0, &HBB, &HFF) : Palette(54) = Color.FromArgb(255, &H0, &H77, &HFF) : Palette(55) = Color.FromArgb(255, &H0, &H44, &HFF)
        Palette(56) = Color.FromArgb(255, &H77, &H77, &HFF) : Palette(57) = Color.FromArgb(255, &H99, &H77, &HFF) : Palette(58) = Color.FromArgb(255, &HBB, &H77, &HFF) : Palette(59) = Color.FromArgb(255, &HDD, &H77, &HFF) : Palette(60) = Color.FromArgb(255, &HFF, &H77, &HFF) : Palette(61) = Color.FromArgb(255, &HFF, &H77, &HDD) : Palette(62) = Color.FromArgb(255, &HFF, &H77, &HBB) : Palette(63) = Color.FromArgb(255, &HFF, &H77, &H99)
        Palette(64) = Color.FromArgb(255, &HFF, &H77, &H77) : Palette(65) = Color.FromArgb(255, &HFF, &H99, &H77) : Palette(66) = Color.FromArgb(255, &HFF, &HBB, &H77) : Palette(67) = Color.FromArgb(255, &HFF, &HDD, &H77) : Palette(68) = Color.FromArgb(255, &HFF, &HFF, &H77) : Palette(69) = Color.FromArgb(255, &HDD, &HFF, &H77) : Palette(70) = Color.FromArgb(255, &HBB, &HFF, &H77) : Palette(71) = Color.FromArgb(255, &H99, &HFF, &H77)
        Palette(72) = Color.FromArgb(255, &H77, &HFF, &H77) : Palette(73) = Color.FromArgb(255, &H77, &HFF, &H99) : Palette(74) = Color.FromArgb(255, &H77, &HFF, &HBB) : Palette(75) = Color.FromArgb(255, &H77, &HFF, &HDD) : Palette(76) = Color.FromArgb(255, &H77, &HFF, &HFF) : Palette(77) = Color.FromArgb(255, &H77, &HDD, &HFF) : Palette(78) = Color.FromArgb(255, &H77, &HBB, &HFF) : Palette(79) = Color.FromArgb(255, &H77, &H99, &HFF)
        Palette(80) = Color.FromArgb(255, &HBB, &HBB, &HFF) : Palette(81) = Color.FromArgb(255, &HCC, &HBB, &HFF) : Palette(82) = Color.FromArgb(255, &HDD, &HBB, &HFF) : Palette(83) = Color.FromArgb(255, &HEE, &HBB, &HFF) : Palette(84) = Color.FromArgb(255, &HFF, &HBB, &HFF) : Palette(85) = Color.FromArgb(255, &HFF, &HBB, &HEE) : Palette(86) = Color.FromArgb(255, &HFF, &HBB, &HDD) : Palette(87) = Color.FromArgb(255, &HFF, &HBB, &HCC)
        Palette(88) = Color.FromArgb(255, &HFF, &HBB, &HBB) : Palette(89) = Color.FromArgb(255, &HFF, &HCC, &HBB) : Palette(90) = Color.FromArgb(255, &HFF, &HDD, &HBB) : Palette(91) = Color.FromArgb(255, &HFF, &HEE, &HBB) : Palette(92) = Color.FromArgb(255, &HFF, &HFF, &HBB) : Palette(93) = Color.FromArgb(255, &HEE, &HFF, &HBB) : Palette(94) = Color.FromArgb(255, &HDD, &HFF, &HBB) : Palette(95) = Color.FromArgb(255, &HCC, &HFF, &HBB)
        Palette(96) = Color.FromArgb(255, &HBB, &HFF, &HBB) : Palette(97) = Color.FromArgb(255, &HBB, &HFF, &HCC) : Palette(98) = Color.FromArgb(255, &HBB, &HFF, &HDD) : Palette(99) = Color.FromArgb(255, &HBB, &HFF, &HEE) : Palette(100) = Color.FromArgb(255, &HBB, &HFF, &HFF) : Palette(101) = Color.FromArgb(255, &HBB, &HEE, &HFF) : Palette(102) = Color.FromArgb(255, &HBB, &HDD, &HFF) : Palette(103) = Color.FromArgb(255, &HBB, &HCC, &HFF)
        Palette(104) = Color.FromArgb(255, &H0, &H0, &H77) : Palette(105) = Color.FromArgb(255, &H11, &H0, &H77) : Palette(106) = Color.FromArgb(255, &H33, &H0, &H77) : Palette(107) = Color.FromArgb(255, &H55, &H0, &H77) : Palette(108) = Color.FromArgb(255, &H77, &H0, &H77) : Palette(109) = Color.FromArgb(255, &H77, &H0, &H55) : Palette(110) = Color.FromArgb(255, &H77, &H0, &H33) : Palette(111) = Color.FromArgb(255, &H77, &H0, &H11)
        Palette(112) = Color.FromArgb(255, &H77, &H0, &H0) : Palette(113) = Color.FromArgb(255, &H77, &H11, &H0) : Palette(114) = Color.FromArgb(255, &H77, &H33, &H0) : Palette(115) = Color.FromArgb(255, &H77, &H55, &H0) : Palette(116) = Color.FromArgb(255, &H77, &H77, &H0) : Palette(117) = Color.FromArgb(255, &H55, &H77, &H0) : Palette(118) = Color.FromArgb(255, &H33, &H77, &H0) : Palette(119) = Color.FromArgb(255, &H11, &H77, &H0)
        Palette(120) = Color.FromArgb(255, &H0, &H77, &H0) : Palette(121) = Color.FromArgb(255, &H0, &H77, &H11) : Palette(122) = Color.FromArgb(255, &H0, &H77, &H33) : Palette(123) = Color.FromArgb(255, &H0, &H77, &H55) : Palette(124) = Color.FromArgb(255, &H0, &H77, &H77) : Palette(125) = Color.FromArgb(255, &H0, &H55, &H77) : Palette(126) = Color.FromArgb(255, &H0, &H33, &H77) : Palette(127) = Color.FromArgb(255, &H0, &H11, &H77)
        Palette(128) = Color.FromArgb(255, &H33, &H33, &H77) : Palette(129) = Color.FromArgb(255, &H44, &H33, &H77) : Palette(130) = Color.FromArgb(255, &H55, &H33, &H77) : Palette(131) = Color.FromArgb(255, &H66, &H33, &H77) : Palette(132) = Color.FromArgb(255, &H77, &H33, &H77) : Palette(133) = Color.FromArgb(255, &H77, &H33, &H66) : Palette(134) = Color.FromArgb(255, &H77, &H33, &H55) : Palette(135) = Color.FromArgb(255, &H77, &H33, &H44)
        Palette(136) = Color.FromArgb(255, &H77, &H33, &H33) : Palette(137) = Color.FromArgb(255, &H77, &H44, &H33) : Palette(138) = Color.FromArgb(255, &H77, &H55, &H33) : Palette(139) = Color.FromArgb(255, &H77, &H66, &H33) : Palette(140) = Color.FromArgb(255, &H77, &H77, &H33) : Palette(141) = Color.FromArgb(255, &H66, &H77, &H33) : Palette(142) = Color.FromArgb(255, &H55, &H77, &H33) : Palette(143) = Color.FromArgb(255, &H44, &H77, &H33)
        Palette(144) = Color.FromArgb(255, &H33, &H77, &H33) : Palette(145) = Color.FromArgb(255, &H33, &H77, &H44) : Palette(146) = Color.FromArgb(255, &H33, &H77, &H55) : Palette(147) = Color.FromArgb(255, &H33, &H77, &H66) : Palette(148) = Color.FromArgb(255, &H33, &H77, &H77) : Palette(149) = Color.FromArgb(255, &H33, &H66, &H77) : Palette(150) = Color.FromArgb(255, &H33, &H55, &H77) : Palette(151) = Color.FromArgb(255, &H33, &H44, &H77)
        Palette(152) = Color.FromArgb(255, &H44, &H55, &H77) : Palette(153) = Color.FromArgb(255, &H55, &H55, &H77) : Palette(154) = Color.FromArgb(255, &H60, &H55, &H77) : Palette(155) = Color.FromArgb(255, &H66, &H55, &H77) : Palette(156) = Color.FromArgb(255, &H77, &H55, &H66) : Palette(157) = Color.FromArgb(255, &H77, &H55, &H60) : Palette(158) = Color.FromArgb(255, &H77, &H55, &H55) : Palette(159) = Color.FromArgb(255, &H77, &H55, &H55)


        Palette(160) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(161) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(162) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(163) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(164) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(165) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(166) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(167) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(168) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(169) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(170) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(171) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(172) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(173) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(174) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(175) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(176) = Color.FromArgb(255, &H0, &H0, &H0)
        Palette(177) = Color.FromArgb(255, &H4, &H4, &H4)
        Palette(178) = Color.FromArgb(255, &H8, &H8, &H8)
        Palette(179) = Color.FromArgb(255, &HC, &HC, &HC)
        Palette(180) = Color.FromArgb(255, &H10, &H10, &H10)
        Palette(181) = Color.FromArgb(255, &H14, &H14, &H14)
        Palette(182) = Color.FromArgb(255, &H18, &H18, &H18)
        Palette(183) = Color.FromArgb(255, &H1C, &H1C, &H1C)
        Palette(184) = Color.FromArgb(255, &H20, &H20, &H20)
        Palette(185) = Color.FromArgb(255, &H24, &H24, &H24)
        Palette(186) = Color.FromArgb(255, &H28, &H28, &H28)
        Palette(187) = Color.FromArgb(255, &H2C, &H2C, &H2C)
        Palette(188) = Color.FromArgb(255, &H30, &H30, &H30)
        Palette(189) = Color.FromArgb(255, &H34, &H34, &H34)
        Palette(190) = Color.FromArgb(255, &H38, &H38, &H38)
        Palette(191) = Color.FromArgb(255, &H3C, &H3C, &H3C)
        Palette(192) = Color.FromArgb(255, &H40, &H40, &H40)
        Palette(193) = Color.FromArgb(255, &H44, &H44, &H44)
        Palette(194) = Color.FromArgb(255, &H48, &H48, &H48)
        Palette(195) = Color.FromArgb(255, &H4C, &H4C, &H4C)
        Palette(196) = Color.FromArgb(255, &H50, &H50, &H50)
        Palette(197) = Color.FromArgb(255, &H54, &H54, &H54)
        Palette(198) = Color.FromArgb(255, &H58, &H58, &H58)
        Palette(199) = Color.FromArgb(255, &H5C, &H5C, &H5C)
        Palette(200) = Color.FromArgb(255, &H60, &H60, &H60)
        Palette(201) = Color.FromArgb(255, &H64, &H64, &H64)
        Palette(202) = Color.FromArgb(255, &H68, &H68, &H68)
        Palette(203) = Color.FromArgb(255, &H6C, &H6C, &H6C)
        Palette(204) = Color.FromArgb(255, &H70, &H70, &H70)
        Palette(205) = Color.FromArgb(255, &H74, &H74, &H74)
        Palette(206) = Color.FromArgb(255, &H78, &H78, &H78)
        Palette(207) = Color.FromArgb(255, &H7C, &H7C, &H7C)
        Palette(208) = Color.FromArgb(255, &H80, &H80, &H80)
        Palette(209) = Color.FromArgb(255, &H84, &H84, &H84)
        Palette(210) = Color.FromArgb(255, &H88, &H88, &H88)
        Palette(211) = Color.FromArgb(255, &H8C, &H8C, &H8C)
        Palette(212) = Color.FromArgb(255, &H90, &H90, &H90)
        Palette(213) = Color.FromArgb(255, &H94, &H94, &H94)
        Palette(214) = Color.FromArgb(255, &H98, &H98, &H98)
        Palette(215) = Color.FromArgb(255, &H9C, &H9C, &H9C)
        Palette(216) = Color.FromArgb(255, &HA0, &HA0, &HA0)
        Palette(217) = Color.FromArgb(255, &HA4, &HA4, &HA4)
        Palette(218) = Color.FromArgb(255, &HA8, &HA8, &HA8)
        Palette(219) = Color.FromArgb(255, &HAC, &HAC, &HAC)
        Palette(220) = Color.FromArgb(255, &HB0, &HB0, &HB0)
        Palette(221) = Color.FromArgb(255, &HB4, &HB4, &HB4)
        Palette(222) = Color.FromArgb(255, &HB8, &HB8, &HB8)
        Palette(223) = Color.FromArgb(255, &HBC, &HBC, &HBC)
        Palette(224) = Color.FromArgb(255, &HC0, &HC0, &HC0)
        Palette(225) = Color.FromArgb(255, &HC4, &HC4, &HC4)
        Palette(226) = Color.FromArgb(255, &HC8, &HC8, &HC8)
        Palette(227) = Color.FromArgb(255, &HCC, &HCC, &HCC)
        Palette(228) = Color.FromArgb(255, &HD0, &HD0, &HD0)
        Palette(229) = Color.FromArgb(255, &HD4, &HD4, &HD4)
        Palette(230) = Color.FromArgb(255, &HD8, &HD8, &HD8)
        Palette(231) = Color.FromArgb(255, &HDC, &HDC, &HDC)
        Palette(232) = Color.FromArgb(255, &HE0, &HE0, &HE0)
        Palette(233) = Color.FromArgb(255, &HE4, &HE4, &HE4)
        Palette(234) = Color.FromArgb(255, &HE8, &HE8, &HE8)
        Palette(235) = Color.FromArgb(255, &HEC, &HEC, &HEC)
        Palette(236) = Color.FromArgb(255, &HF0, &HF0, &HF0)
        Palette(237) = Color.FromArgb(255, &HF4, &HF4, &HF4)
        Palette(238) = Color.FromArgb(255, &HF8, &HF8, &HF8)
        Palette(239) = Color.FromArgb(255, &HFC, &HFC, &HFC)
        Palette(240) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(241) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(242) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(243) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(244) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(245) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(246) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(247) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(248) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(249) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(250) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(251) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(252) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(253) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(254) = Color.FromArgb(255, &HFF, &HFF, &HFF)
        Palette(255) = Color.FromArgb(255, &HFF, &HFF, &HFF)
    End Sub


    ''' <summary>
    ''' Closes through the same path as the error cases, so FormClosing re-enables frmMain and
    ''' resumes its thread.
    ''' </summary>
    Private Sub ExitBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitBtn.Click

        Close()

    End Sub
End Class
