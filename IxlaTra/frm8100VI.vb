Public Class frm8100VI
  'Model 8100 Color and Monochrome screen types have slightly different
  'bitmap sizes.  All other details are the same.  We will use Model=1
  'for color and Model=2 for monochrome.
  Public ActivePalette As Integer = 0
  Dim Palette(256) As Color
  Dim Palette1(256) As Color
  Dim Palette2(256) As Color
  Dim Palette3(256) As Color
  Dim Palette4(256) As Color
  Dim Palette5(256) As Color
  Dim CurrentScreen As Integer
  Dim COMErrorFlag As Boolean = False
  Dim MasterTimer As DateTime
  Dim Bitmap(230453) As Byte
  Dim Model As Integer
  Dim Version As Integer
  Dim UsingErrorCheck As Boolean = False
  Dim BitmapStream As New IO.MemoryStream()
  Dim Minimized As Boolean = False
  Public Const SCREEN_SCAN As Integer = 0
  Public Const SCREEN_EVENT As Integer = 1
  Public Const SCREEN_FILE As Integer = 2
  Public Const SCREEN_LTS As Integer = 3
  Public LandscapeVI As Boolean = False

#Region "Window Dragging"
  'Code to allow dragging the window by the client area
  'Subclass the windowproc
  Private Const WM_NCHITTEST As Integer = &H84
  Private Const HTCLIENT As Integer = &H1
  Private Const HTCAPTION As Integer = &H2
  ''' <summary>
  ''' Override Window Proc
  ''' </summary>
  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    ' Trap the WM_NCHITTEST message
    Select Case m.Msg
      Case WM_NCHITTEST
        ' Get the point that was clicked
        ' and make it client coordinates.
        Dim p As Point
        p.X = CInt((m.LParam.ToInt64() And &HFFFFL) Xor &H8000L) - &H8000
        p.Y = CInt(((m.LParam.ToInt64() >> 16) And &HFFFFL) Xor &H8000L) - &H8000
        p = PointToClient(p)
        MyBase.WndProc(m)
        ' If it was a client area click...
        If m.Result = HTCLIENT Then
          'Except the buttons are in the client area and I don't want
          'to be able to move around by dragging the buttons.

          'Set Play Button Area as a region that can't be dragged.
          If p.X > 246 And p.X < 322 _
          And p.Y > 356 And p.Y < 393 Then
            Return
          ElseIf p.X > 30 And p.X < 107 _
          And p.Y > 355 And p.Y < 393 Then
            Return
          ElseIf p.X > 269 And p.X < 346 _
          And p.Y > 420 And p.Y < 457 Then
            Return
          ElseIf p.X > 7 And p.X < 83 _
          And p.Y > 419 And p.Y < 456 Then
            Return
          ElseIf p.X > 247 And p.X < 322 _
          And p.Y > 485 And p.Y < 522 Then
            Return
          ElseIf p.X > 30 And p.X < 106 _
          And p.Y > 485 And p.Y < 522 Then
            Return
          ElseIf p.X > 140 And p.X < 213 _
          And p.Y > 404 And p.Y < 478 Then
            Return
          ElseIf p.X > 134 And p.X < 220 _
          And p.Y > 361 And p.Y < 396 Then
            Return
          ElseIf p.X > 133 And p.X < 220 _
          And p.Y > 483 And p.Y < 520 Then
            Return
          ElseIf p.X > 96 And p.X < 132 _
          And p.Y > 397 And p.Y < 484 Then
            Return
          ElseIf p.X > 221 And p.X < 258 _
          And p.Y > 397 And p.Y < 484 Then
            Return
          ElseIf p.X > 208 And p.Y > 543 Then
            Return
          End If

          ' Then treat it as a caption click
          m.Result = HTCAPTION
        End If
      Case Else
        MyBase.WndProc(m)
    End Select
  End Sub
#End Region

#Region "Form Loading"
  Private Sub frmVirtualScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                    Handles MyBase.Load
    'Disable Virtual Instrument and pause the thread that
    'scans for new devices to connect with.
    Dim b(50) As Byte
    frmMain.Enabled = False  'Disable button and menu control

    BuildBitmapHeader()
   
    SetPortrait()  'Set default screen size.

    AutoMax.Text = Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString & "kb/s"

    frmMain.ConnectionManagerThread.Suspend()

    'Attempt to connect to the device.
    SendByte(&H3)
    If Not WaitForBytesWithTimeout(1, 1000) Then
      Me.Close()
      Exit Sub
    End If
    Dim NumBytes As Integer = frmMain.SerialPort1.BytesToRead
    b(0) = frmMain.SerialPort1.ReadByte
    If b(0) <> 75 Then
      Me.Close()
      Exit Sub
    End If

    'Get Version Information
    SendByte(&HCB)
    If Not WaitForBytesWithTimeout(4, 1000) Then
      Me.Close()
      Exit Sub
    End If
    NumBytes = frmMain.SerialPort1.BytesToRead
    b(0) = frmMain.SerialPort1.ReadByte
    b(1) = frmMain.SerialPort1.ReadByte
    b(2) = frmMain.SerialPort1.ReadByte
    b(3) = frmMain.SerialPort1.ReadByte
    If b(0) <> 77 Then
      Me.Close()
      Exit Sub
    End If

    'Get palette
    SendByte(&H28)
    If Not WaitForBytesWithTimeout(4, 1000) Then
      Me.Close()
      Exit Sub
    End If
    b(0) = frmMain.SerialPort1.ReadByte
    b(1) = frmMain.SerialPort1.ReadByte
    b(2) = frmMain.SerialPort1.ReadByte
    b(3) = frmMain.SerialPort1.ReadByte
    LoadPalette(b(3))

    ComTimer.Start()
  End Sub
  Private Sub frmVirtualScreen_Close(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                    Handles Me.FormClosing
    If COMErrorFlag = False Then SendByte(&H4)
    frmMain.Enabled = True
    frmMain.ConnectionManagerThread.Resume()
  End Sub
#End Region

#Region "ComTimer_Tick"
  Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                     Handles ComTimer.Tick
    'This timer checks the serial port for anything waiting that needs
    'to be processed.
    Dim i As Integer

    If COMErrorFlag = True Then
      Me.Close()
      Exit Sub
    End If

    Try
      If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
      If frmMain.SerialPort1.BytesToRead > 100000 Then
        frmMain.SerialPort1.ReadExisting()  'Emergency flush
        If frmMain.SerialPort1.BytesToRead = 0 Then Exit Sub
      End If
    Catch Ex As Exception
      COMErrorFlag = True
      Me.Close()
      Exit Sub
    End Try

    i = frmMain.SerialPort1.ReadByte()

    If i = &H48 Then  'Standard Bayer Decode
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 1
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = False
      BuildBitmapHeader()
      ReadFrame()
      If currentLandscape Then SetPortrait()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H49 Then  'Step 3 Bayer Decode
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 2
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = False
      BuildBitmapHeader()
      ReadFrame()
      If currentLandscape Then SetPortrait()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H4A Then  'Interpolation Didn't work for the front camera so I removed it.
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 5
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = False
      BuildBitmapHeader()
      ReadFrame()
      If currentLandscape Then SetPortrait()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H4C Then  'Standard Bayer Decode
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 1
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = True
      BuildBitmapHeader()
      ReadFrame()
      If Not currentLandscape Then SetLandscape()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H4D Then  'Step 3 Bayer Decode
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 2
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = True
      BuildBitmapHeader()
      ReadFrame()
      If Not currentLandscape Then SetLandscape()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H4E Then  'Simple Interpolation
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 3
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = True
      BuildBitmapHeader()
      ReadFrame()
      If Not currentLandscape Then SetLandscape()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H4F Then  'Simple Interpolation
      Dim currentLandscape As Object = LandscapeVI
      ActivePalette = 4
      UsingErrorCheck = True
      Me.Cursor = Cursors.WaitCursor
      LandscapeVI = True
      BuildBitmapHeader()
      ReadFrame()
      If Not currentLandscape Then SetLandscape()
      Me.Cursor = Cursors.Arrow
      UsingErrorCheck = False
    ElseIf i = &H50 Then  'Get Palette
      i = frmMain.SerialPort1.ReadByte()
      If i = &H41 Then
        i = frmMain.SerialPort1.ReadByte()
        If i = &H4C Then
          i = frmMain.SerialPort1.ReadByte()
          If i = 1 Then
            LoadPalette(1)
          ElseIf i = 2 Then
            LoadPalette(2)
          ElseIf i = 3 Then
            LoadPalette(3)
          ElseIf i = 4 Then
            LoadPalette(4)
          ElseIf i = 5 Then
            LoadPalette(5)
          End If
        End If
      End If
    Else
      'If we get something other that what is expected, flush it.
      frmMain.SerialPort1.ReadExisting()
    End If
  End Sub
#End Region

#Region "ReadFrame"
  Private Sub ReadFrame()
    Dim Counter, ByType, ByValue As Integer
    Dim TimeOut As DateTime, TimeRemaining As TimeSpan
    Dim MaxBytesWaiting As Integer = 0
    Dim ByteCount As Integer = 0
    Dim Length As Integer
    Dim Checksum As Integer = 0
    Dim RcvChecksum As Integer

    'Get mode
    If UsingErrorCheck Then
      If (frmMain.SerialPort1.ReadByte()) <> &HFF Then
        SendByte(200)
        Exit Sub
      End If
      RcvChecksum = frmMain.SerialPort1.ReadByte()
      RcvChecksum = RcvChecksum << 8
      RcvChecksum = RcvChecksum Or frmMain.SerialPort1.ReadByte()
    End If

    'Get length
    Length = frmMain.SerialPort1.ReadByte()
    Length = Length << 8
    Length = Length Or frmMain.SerialPort1.ReadByte()
    Length = Length << 8
    Length = Length Or frmMain.SerialPort1.ReadByte()
    Length = Length << 8
    Length = Length Or frmMain.SerialPort1.ReadByte()

    If Length < 0 Then
      SendByte(200)
      Exit Sub
    End If

    TimeOut = Now.AddMilliseconds(500)
    MasterTimer = Now

    While frmMain.SerialPort1.BytesToRead < Length
      'Buffer underruns can result if data control rates are enabled in
      'the watch (Scope/Meter) or if the scope frequency (in the
      'frame feature) is set to low.  In these situations the scope pauses
      'between frames.
      If frmMain.SerialPort1.BytesToRead > MaxBytesWaiting Then
        'Bytes are still coming in... reset the timeout.
        MaxBytesWaiting = frmMain.SerialPort1.BytesToRead
        TimeOut = Now.AddMilliseconds(500)
      ElseIf Now > TimeOut Then
        'We developed a buffer underrun.  Turn data on again and try again.
        SendByte(200)
        Exit Sub
      End If
    End While

    'Update timing display
    TimeRemaining = Now.Subtract(MasterTimer)
    Label1.Text = Math.Floor(TimeRemaining.TotalMilliseconds).ToString & "ms @ " & Math.Floor(frmMain.SerialPort1.BaudRate / 1000).ToString & "kb/s"

    Dim ByteArray(Length) As Byte

    Dim NumBytes As Integer = 0
    Do While NumBytes < Length
      NumBytes += frmMain.SerialPort1.Read(ByteArray, NumBytes, Length - NumBytes)
    Loop

    'Error check
    If UsingErrorCheck Then
      'Since one byte is reserved for the value we cannot exceed 256
      'unique values. (0..255).
      For i As Integer = 0 To Length - 1
        Checksum += ByteArray(i)
      Next i

      'Another reason we can't exceed 256 values.
      Checksum = Checksum Mod 65536

      If Checksum <> RcvChecksum Then
        'There was an error.  Turn data on again and try again.
        SendByte(200)
        Exit Sub
      End If
    End If

    Counter = 230453  'Index in output bitmap

    'Expand Data
    Dim Index As Integer = 0
    Dim RunLength As Integer
    While Index < Length
      RunLength = ByteArray(Index) 'Get the run length first.
      Index += 1
      ByValue = ByteArray(Index)  'Now get the value
      Index += 1
      For j As Integer = 1 To RunLength
        If ActivePalette = 0 Then
          BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette(ByValue).ToArgb >> 16 And 255))
          BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette(ByValue).ToArgb >> 8 And 255))
          BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette(ByValue).ToArgb And 255))
        ElseIf ActivePalette = 1 Then
          BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette1(ByValue).ToArgb >> 16 And 255))
          BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette1(ByValue).ToArgb >> 8 And 255))
          BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette1(ByValue).ToArgb And 255))
        ElseIf ActivePalette = 2 Then
          BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette2(ByValue).ToArgb >> 16 And 255))
          BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette2(ByValue).ToArgb >> 8 And 255))
          BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette2(ByValue).ToArgb And 255))
        ElseIf ActivePalette = 3 Then
          BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette3(ByValue).ToArgb >> 16 And 255))
          BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette3(ByValue).ToArgb >> 8 And 255))
          BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette3(ByValue).ToArgb And 255))
        ElseIf ActivePalette = 4 Then
          BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette4(ByValue).ToArgb >> 16 And 255))
          BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette4(ByValue).ToArgb >> 8 And 255))
          BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette4(ByValue).ToArgb And 255))
        ElseIf ActivePalette = 5 Then
          BitmapStream.Seek(Counter, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette5(ByValue).ToArgb >> 16 And 255))
          BitmapStream.Seek(Counter - 1, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette5(ByValue).ToArgb >> 8 And 255))
          BitmapStream.Seek(Counter - 2, IO.SeekOrigin.Begin)
          BitmapStream.WriteByte((Palette5(ByValue).ToArgb And 255))
        End If
        Counter -= 3
        If Counter < 54 Then Exit While
      Next
    End While
    Try
      Dim OldImage As System.Drawing.Image = PictureBox1.Image
      BitmapStream.Seek(0, IO.SeekOrigin.Begin)
      PictureBox1.Image = System.Drawing.Image.FromStream(BitmapStream)
      If OldImage IsNot Nothing Then OldImage.Dispose()
      PictureBox1.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
    Catch ex As ArgumentException
      MessageBox.Show("Image Format Exception", "Error", _
       MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub
#End Region

#Region "ScreenClick"
  Private Sub ScreenClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseClick
    'The user clicked the screen.  Police the click to make sure it's valid
    'then send it off to the device.
    Dim Position As Point = PictureBox1.PointToClient(Cursor.Position)

    If e.Button = Windows.Forms.MouseButtons.Left Then
      If LandscapeVI Then
        Position.Y = 320 - Position.Y
      ElseIf Position.X < 0 Or Position.X > 240 Or Position.Y < 0 Or Position.Y > 320 Then
        Exit Sub
      End If
      'Check that this is a valid click.
      frmMain.SerialPort1.BaseStream.Flush()
      frmMain.SerialPort1.ReadExisting()
      SendByte(&H12) 'send click command
      Threading.Thread.Sleep(100)
      SendByte(Position.X >> 8)  'high byte
      Threading.Thread.Sleep(100)
      SendByte(Position.X And 255) 'low byte
      Threading.Thread.Sleep(100)
      SendByte(Position.Y >> 8)  'high byte
      Threading.Thread.Sleep(100)
      SendByte(Position.Y And 255) 'low byte
    End If
  End Sub

#End Region

#Region "FormClick"
  Private Sub FormClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
    'See where they clicked to see if it was a button on the form.
    Dim Location As Point = Me.PointToClient(Cursor.Position)

    If Location.X > 246 And Location.X < 322 _
    And Location.Y > 356 And Location.Y < 393 Then
      SendByte(&HF9)
    End If
    If Location.X > 30 And Location.X < 107 _
    And Location.Y > 355 And Location.Y < 393 Then
      SendByte(&HFA)
    End If
    If Location.X > 269 And Location.X < 346 _
    And Location.Y > 420 And Location.Y < 457 Then
      SendByte(&HFB)
    End If
    If Location.X > 7 And Location.X < 83 _
    And Location.Y > 419 And Location.Y < 456 Then
      SendByte(&HFC)
    End If
    If Location.X > 247 And Location.X < 322 _
    And Location.Y > 485 And Location.Y < 522 Then
      SendByte(&HFE)
    End If
    If Location.X > 30 And Location.X < 106 _
    And Location.Y > 485 And Location.Y < 522 Then
      Shutdown()
    End If
    If Location.X > 140 And Location.X < 213 _
    And Location.Y > 404 And Location.Y < 478 Then
      SendByte(&HF8)
    End If
    If Location.X > 134 And Location.X < 220 _
    And Location.Y > 361 And Location.Y < 396 Then
      SendByte(&HF4)
    End If
    If Location.X > 133 And Location.X < 220 _
    And Location.Y > 483 And Location.Y < 520 Then
      SendByte(&HF5)
    End If
    If Location.X > 96 And Location.X < 132 _
    And Location.Y > 397 And Location.Y < 484 Then
      SendByte(&HF6)
    End If
    If Location.X > 221 And Location.X < 258 _
    And Location.Y > 397 And Location.Y < 484 Then
      SendByte(&HF7)
    End If
    If Location.X > 208 And Location.Y > 543 Then
      'Disconnect Button
      SendByte(&HCE)
    End If
  End Sub
#End Region

  Private Sub KeyHandler(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    Select Case e.KeyCode
      Case Keys.Left : SendByte(&HF6)
      Case Keys.Right : SendByte(&HF7)
      Case Keys.Up : SendByte(&HF4)
      Case Keys.Down : SendByte(&HF5)
      Case Keys.Return : SendByte(&HF8)
      Case Keys.M : SendByte(&HFC)
      Case Keys.Space : SendByte(&HFA)
      Case Keys.Z : SendByte(&HF9)
      Case Keys.A : SendByte(&HFB)
      Case Keys.S : SendByte(&HFE)
      Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home 'Do nothing
      Case Else
        'Drop out
        Exit Sub
    End Select
  End Sub

  Private Sub ForceUpdateBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ForceUpdateBtn.Click
    SendByte(&HC8)
  End Sub

  Private Sub DisconnectBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectBtn.Click
    If DisconnectBtn.Text = "Disconnect" Then
      SendByte(&H4) 'Disconnect
      PictureBox1.Image = Nothing
      DisconnectBtn.Text = "Connect"
    Else
      SendByte(&H3) 'Reconnect
      DisconnectBtn.Text = "Disconnect"
      SendByte(&HC8)
    End If
  End Sub
#Region "Shutdown"
  Private Sub Shutdown()
    If MessageBox.Show("Once shut down the instrument CANNOT be restarted remotely. Are you sure you want to shut down the instrument?", "Confirm Shutdown", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
      SendByte(1)
      If WaitForBytesWithTimeout(1, 1000) Then
        'Instrument will go to sleep
        SendByte(&HFF) 'Command power down
        Me.Close()
      End If
    End If
  End Sub
#End Region

  Private Sub SendByte(ByVal data As Byte)
    Dim temp(1) As Byte
    temp(0) = data
    Try
      frmMain.SerialPort1.Write(temp, 0, 1)
      frmMain.SerialPort1.BaseStream.Flush()
    Catch
      COMErrorFlag = True
      Me.Close()
    End Try
  End Sub
  Private Function WaitForBytesWithTimeout(ByVal bytes As Integer, ByVal msTimeout As Integer) As Boolean
    Dim TimeoutPoint As DateTime = Now.AddMilliseconds(msTimeout)
    While frmMain.SerialPort1.BytesToRead < bytes
      If Now > TimeoutPoint Then
        'We timed out
        Return False
      End If
    End While
    Return True
  End Function

  Private Sub LoadPalette(ByVal num As Object)
    Dim r, g, b As Integer
    For i As Integer = 0 To 255
      'Same palette in all modes.
      r = frmMain.SerialPort1.ReadByte()
      g = frmMain.SerialPort1.ReadByte()
      b = frmMain.SerialPort1.ReadByte()
      If num = 1 Then
        Palette1(i) = Color.FromArgb(255, r, g, b)
      End If
      If num = 2 Then
        Palette2(i) = Color.FromArgb(255, r, g, b)
      End If
      If num = 3 Then
        Palette3(i) = Color.FromArgb(255, r, g, b)
      End If
      If num = 4 Then
        Palette4(i) = Color.FromArgb(255, r, g, b)
      End If
      If num = 5 Then
        Palette5(i) = Color.FromArgb(255, r, g, b)
      End If
    Next
  End Sub
#Region "Landscape Mode Switching"
  Private Sub SetLandscape()
    LandscapeVI = True
    Me.Width = 336
    Me.Height = 304
    PictureBox1.Width = 320
    PictureBox1.Height = 240
    BuildBitmapHeader()
  End Sub
  Private Sub SetPortrait()
    LandscapeVI = False
    Me.Width = 256
    Me.Height = 384
    PictureBox1.Width = 240
    PictureBox1.Height = 320
    BuildBitmapHeader()
  End Sub
  Private Sub BuildBitmapHeader()
    BitmapStream.Seek(0, IO.SeekOrigin.Begin) 'Reset file pointer to beginning.
    BitmapStream.WriteByte(&H42)  'B
    BitmapStream.WriteByte(&H4D)  'M Tags image as bitmap
    BitmapStream.WriteByte(&H36)  'Size of entire file, little endian
    BitmapStream.WriteByte(&H84)
    BitmapStream.WriteByte(&H3)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)  'next two bytes are reserved, should be 0
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H36)  'Offset to beginning of bitmap data
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H28)  'Number of bytes in the info header
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    If LandscapeVI Then
      BitmapStream.WriteByte(&H40) 'Image width
      BitmapStream.WriteByte(&H1)
      BitmapStream.WriteByte(&H0)
      BitmapStream.WriteByte(&H0)

      BitmapStream.WriteByte(&HF0) 'Image height
      BitmapStream.WriteByte(&H0)
      BitmapStream.WriteByte(&H0)
      BitmapStream.WriteByte(&H0)
    Else
      BitmapStream.WriteByte(&HF0) 'Image width
      BitmapStream.WriteByte(&H0)
      BitmapStream.WriteByte(&H0)
      BitmapStream.WriteByte(&H0)

      BitmapStream.WriteByte(&H40) 'Image height
      BitmapStream.WriteByte(&H1)
      BitmapStream.WriteByte(&H0)
      BitmapStream.WriteByte(&H0)
    End If

    BitmapStream.WriteByte(&H1)  'Number of color planes
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H18)  'Bits per pixel
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H0)  'Compression Type (0=none)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H0)  'Size of image data
    BitmapStream.WriteByte(&H84)
    BitmapStream.WriteByte(&H3)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H0)    'X Pixels per meter
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H0)    'Y Pixels per meter
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H0)  'Colors in palette (0 if no palette)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)

    BitmapStream.WriteByte(&H0)  'Important colors (0 indicates all)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
    BitmapStream.WriteByte(&H0)
  End Sub
#End Region

  Private Sub ExitBtn_Click(sender As Object, e As EventArgs) Handles ExitBtn.Click
    Me.Close()
  End Sub
End Class
