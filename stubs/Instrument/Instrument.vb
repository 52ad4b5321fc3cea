' Stand-in for the instrument (an OTDR on the serial link). It is a console program that runs on the
' far end of a pseudo-terminal pair and answers as frmMain.ConnectionManager.vb (ConnectionManager,
' FindCommands), the Download* handlers and frmDebug expect an instrument to:
'
'   socat pty,raw,echo=0,link=/dev/ttyUSB9 pty,raw,echo=0,link=/tmp/instrument &
'   mono Instrument.exe -brr 107 -model 12 -version 4660 [-flash flash.bin] [-port /tmp/instrument] file.sor file.lts ...
'
' The program's Mono SerialPort opens the pty only with mono-pty.config as its $HOME/.mono/config.
'
' Until identified it sends "TTI" and the baud-rate byte (-brr; the program's BRRToBaudRate gives
' 100000000 / ((brr + 1) * 8)) once a second, and at once on 0x04. 0xCB is answered with "M", the
' model id (-model) and the version (-version) high byte first. 0xF3 marks the program as connected;
' a second later the files are pushed once, one every two seconds: a .sor as "7000A_SOR", name
' length, name, length + 41 (Download7000ASORFile takes 41 off), bytes; a .lts as "7000A_LTS",
' name length, name, length, bytes. 0x04 makes it unidentified again. 0x3C, a start address and an
' end address (four bytes each, high first) is answered with the start address echoed, then the
' bytes of the -flash file from start to end (0xFF past its end, as erased flash reads).
Module Instrument

    Private Port As FileStream
    Private ReadOnly PortLock As New Object
    Private Identified As Boolean
    Private Pushed As Boolean
    Private Brr As Byte
    Private ModelId As Byte
    Private Version As Integer
    Private FlashPath As String
    Private ReadOnly Files As New List(Of String)

    Function Main(args() As String) As Integer
        Dim portPath = "/tmp/instrument"
        Dim i = 0
        Dim given = 0
        Do While i < args.Length
            Select Case args(i)
                Case "-port" : portPath = args(i + 1) : i += 2
                Case "-brr" : Brr = CByte(args(i + 1)) : given += 1 : i += 2
                Case "-model" : ModelId = CByte(args(i + 1)) : given += 1 : i += 2
                Case "-version" : Version = CUShort(args(i + 1)) : given += 1 : i += 2
                Case "-flash" : FlashPath = args(i + 1) : i += 2
                Case Else : Files.Add(args(i)) : i += 1
            End Select
        Loop
        If given < 3 Then
            Console.Error.WriteLine("usage: Instrument.exe -brr <byte> -model <id> -version <0-65535> [-flash <file>] [-port <pty>] [file.sor|file.lts ...]")
            Return 2
        End If

        Port = New FileStream(portPath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Console.WriteLine("Instrument on " & portPath & ": advertising TTI " & Brr)

        Dim advertiser As New Thread(Sub()
                                         Do
                                             If Not Identified Then Send(Advertisement)
                                             Thread.Sleep(1000)
                                         Loop
                                     End Sub)
        advertiser.IsBackground = True
        advertiser.Start()

        Do
            Dim command As Integer
            Try
                command = Port.ReadByte()
            Catch ex As IOException
                command = -1
            End Try
            If command < 0 Then Console.WriteLine("link closed") : Return 0
            Select Case command
                Case &H4
                    Console.WriteLine("0x04: disconnect")
                    Identified = False
                    Send(Advertisement)
                Case &HCB
                    Console.WriteLine("0xCB: identify")
                    Identified = True
                    Send(New Byte() {Asc("M"c), ModelId, CByte(Version >> 8), CByte(Version And 255)})
                Case &HF3
                    Console.WriteLine("0xF3: connected")
                    If Not Pushed Then
                        Pushed = True
                        Dim pusher As New Thread(AddressOf PushFiles)
                        pusher.IsBackground = True
                        pusher.Start()
                    End If
                Case &H3C
                    DumpDataflash()
                Case Else
                    Console.WriteLine("ignored 0x" & command.ToString("X2"))
            End Select
        Loop
    End Function

    Private Function Advertisement() As Byte()
        Return New Byte() {Asc("T"c), Asc("T"c), Asc("I"c), Brr}
    End Function

    Private Sub Send(bytes() As Byte)
        SyncLock PortLock
            Port.Write(bytes, 0, bytes.Length)
            Port.Flush()
        End SyncLock
    End Sub

    Private Function BigEndian(value As Integer) As Byte()
        Return New Byte() {(value >> 24) And 255, (value >> 16) And 255, (value >> 8) And 255, value And 255}
    End Function

    Private Sub PushFiles()
        Thread.Sleep(1000)
        For Each path In Files
            Dim bytes = File.ReadAllBytes(path)
            Dim name = Text.Encoding.ASCII.GetBytes(IO.Path.GetFileNameWithoutExtension(path))
            Dim frame As New List(Of Byte)
            Select Case IO.Path.GetExtension(path).ToLowerInvariant()
                Case ".sor"
                    frame.AddRange(Text.Encoding.ASCII.GetBytes("7000A_SOR"))
                    frame.Add(CByte(name.Length))
                    frame.AddRange(name)
                    frame.AddRange(BigEndian(bytes.Length + 41))
                Case ".lts"
                    frame.AddRange(Text.Encoding.ASCII.GetBytes("7000A_LTS"))
                    frame.Add(CByte(name.Length))
                    frame.AddRange(name)
                    frame.AddRange(BigEndian(bytes.Length))
                Case Else
                    Console.Error.WriteLine("not pushed (only .sor and .lts): " & path)
                    Continue For
            End Select
            frame.AddRange(bytes)
            Console.WriteLine("pushing " & path & " (" & bytes.Length & " bytes)")
            Send(frame.ToArray())
            Thread.Sleep(2000)
        Next
    End Sub

    Private Function ReadAddress() As UInteger
        Dim address As UInteger = 0
        For k = 1 To 4
            address = (address << 8) Or CUInt(Port.ReadByte())
        Next
        Return address
    End Function

    Private Sub DumpDataflash()
        Dim startAddress = ReadAddress()
        Send(BigEndian(startAddress))
        Dim endAddress = ReadAddress()
        Console.WriteLine("0x3C: dataflash " & startAddress & " to " & endAddress)
        If FlashPath Is Nothing Then
            Console.Error.WriteLine("no -flash file given; nothing sent")
            Return
        End If
        Dim flash = File.ReadAllBytes(FlashPath)
        Dim dump(CInt(endAddress - startAddress) - 1) As Byte
        For k = 0 To dump.Length - 1
            dump(k) = If(startAddress + k < flash.Length, flash(startAddress + k), CByte(&HFF))
        Next
        Send(dump)
    End Sub

End Module
