Public Class frmDebug


    Public Shared FilePath As String
    Public Shared AddressFrom As String
    Public Shared AddressTo As String

    Private Sub Button_DumpDataflash_Click(sender As Object, e As EventArgs) Handles Button_DumpDataflash.Click
        Dim AddressTo_UInt32, AddressFrom_UInt32, AddressDelta As UInt32

        ' Rejects text that is not a decimal number in the UInt32 range.
        If Not UInt32.TryParse(If(AddressFrom, "0"), AddressFrom_UInt32) OrElse Not UInt32.TryParse(If(AddressTo, "0"), AddressTo_UInt32) Then
            MessageBox.Show("Addresses must be decimal numbers in the valid range.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'Sanity checks
        If AddressFrom_UInt32 = AddressTo_UInt32 Then
            MessageBox.Show("Start and end addresses cannot be equal", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        ElseIf AddressFrom_UInt32 > AddressTo_UInt32 Then
            MessageBox.Show("Start address must be less than end address.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The checks above guarantee a delta of at least 1. The saved file is exactly this many
        ' bytes, so 1000 to 1064 saves 64 bytes.
        AddressDelta = AddressTo_UInt32 - AddressFrom_UInt32

        'Get location to save to
        SaveFileDialog1.Filter = "Binary File|*.bin"
        SaveFileDialog1.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            FilePath = SaveFileDialog1.FileName

            'Temporarily release control of port
            If frmMain.ConnectionManagerThread IsNot Nothing Then
                ' The connection manager must not read the port while the dump streams in. Every
                ' Suspend here is paired with the Resume below.
                frmMain.ConnectionManagerThread.Suspend()
            End If

            Dim CpyAry As Byte() = New Byte() {}
            Try
            'Put OTDR into dump mode
            frmMain.SerialPort1.Write(New Byte() {60}, 0, 1) 'Put OTDR in code database update mode
            System.Threading.Thread.Sleep(1000) 'Wait for OTDR to enter code download mode

            'Send initial address
            frmMain.SerialPort1.Write(New Byte() {(AddressFrom_UInt32 >> 24) And 255, (AddressFrom_UInt32 >> 16) And 255, (AddressFrom_UInt32 >> 8) And 255, AddressFrom_UInt32 And 255}, 0, 4)
            System.Threading.Thread.Sleep(100)
            ' Drops the reply to the start address so it is not counted as dump data.
            frmMain.SerialPort1.ReadExisting() 'throw away response

            'Send final address
            frmMain.SerialPort1.Write(New Byte() {(AddressTo_UInt32 >> 24) And 255, (AddressTo_UInt32 >> 16) And 255, (AddressTo_UInt32 >> 8) And 255, AddressTo_UInt32 And 255}, 0, 4)

            Dim CurrentLength, TotalLength As UInt32
            CurrentLength = 0
            TotalLength = 0

            ' This ends once at least AddressDelta bytes have arrived from the device, or when
            ' nothing more has come for five seconds.
            Dim Timeout As Date = Now.AddSeconds(5)
            Do
                CurrentLength = frmMain.SerialPort1.BytesToRead
                If CurrentLength = 0 Then
                    If Now > Timeout Then
                        MessageBox.Show("The OTDR sent " & TotalLength & " of " & AddressDelta & " bytes.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    Continue Do
                End If
                Timeout = Now.AddSeconds(5)
                Array.Resize(CpyAry, CurrentLength + TotalLength)
                TotalLength += frmMain.SerialPort1.Read(CpyAry, TotalLength, CurrentLength)
            Loop Until TotalLength >= AddressDelta

            Array.Resize(CpyAry, AddressDelta) 'There might be a bit of extra data here since we are reading whatever's in the serial port, so just resize to what we want
            Finally

            'Give control back to connectionmanager
            If frmMain.ConnectionManagerThread IsNot Nothing Then
                ' Resumes before the file is written, so a failed write still leaves the
                ' connection manager running.
                frmMain.ConnectionManagerThread.Resume()
            End If
            End Try

            'Save the file
            My.Computer.FileSystem.WriteAllBytes(FilePath, CpyAry, False)

            MessageBox.Show("Complete", "Complete", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)


        End If

    End Sub

    Private Sub TextBox_DumpDataflash_From_TextChanged(sender As Object, e As EventArgs) Handles TextBox_DumpDataflash_From.TextChanged
        AddressFrom = TextBox_DumpDataflash_From.Text
    End Sub

    Private Sub TextBox_DumpDataflash_To_TextChanged(sender As Object, e As EventArgs) Handles TextBox_DumpDataflash_To.TextChanged
        AddressTo = TextBox_DumpDataflash_To.Text
    End Sub

    Private Sub frmDebug_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.CenterToParent()
    End Sub

    Private Sub Button_DownloadRAMCode_Click(sender As Object, e As EventArgs) Handles Button_DownloadRAMCode.Click
        MessageBox.Show("Close this window then begin code download on OTDR", "OTDR code download", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ' The message box is modal, so the save starts only after the user dismisses it.
        frmMain.SaveOTDRCodeFromRAM()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim conv As Byte()
        Dim pic As Bitmap
        ' Test only: reads a bitmap from a fixed path, passes it through ToByteArray and writes
        ' the bytes to another fixed path.
        pic = New Bitmap("c:\scope.bmp")
        conv = pic.ToByteArray
        pic.Dispose()

        System.IO.File.WriteAllBytes("C:\test.bmp", conv)
    End Sub
End Class
