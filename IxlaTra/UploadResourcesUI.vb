' Uploads a set of files from a user-chosen zip archive to an instrument over frmMain's serial
' port. Main drives the sequence: ExtractResourceArchive unpacks the zip into a newly named
' temporary folder, ParseCommandFile reads command.txt from it into FilesToUpload, and UploadFile
' sends each entry in turn while Main waits for a one-byte reply after each. TempDirectoryPath,
' FilesToUpload and NumberOfFilesToUpload are set by the first two steps and read by the later
' ones, so the calls must run in that order. After a successful extraction, each exit path in Main
' tries to delete the temporary folder before closing.
Imports System.IO
Imports Ionic.Zip
Imports System.Threading
Imports System.IO.Ports

Public Class UploadResourcesUI
    Public ZipFilePath As String = ""
    ''' <summary>
    ''' Set by ExtractResourceArchive; Main deletes this folder when the run ends.
    ''' </summary>
    Public TempDirectoryPath As String = ""
    ''' <summary>
    ''' Counts every line of command.txt, including entries later marked skip.
    ''' </summary>
    Public NumberOfFilesToUpload as Integer = 0
    ''' <summary>
    ''' One entry per command line, resized and filled by ParseCommandFile.
    ''' </summary>
    Public FilesToUpload() as FileToUploadClass


    Private Sub UploadResourcesUI_Load(sender As Object, e As EventArgs) Handles Me.Load
        
    End Sub

    Private Sub Button_Go_Click(sender As Object, e As EventArgs) Handles Button_Go.Click
        Call Main()
    End Sub

    Private Sub Main()
        ' Cancelling the dialog closes the form before anything is sent to the instrument.
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
            Me.Close()
            Exit Sub
        End If
        ' Go is re-enabled only when extraction fails, so the user can pick another archive.
        Button_Go.Enabled = False
        Button_Go.Refresh()
        ZipFilePath = OpenFileDialog1.FileName
        
        If ExtractResourceArchive(ZipFilePath) = False Then
            Button_Go.Enabled = True
            Exit Sub
        End If

        ' A bad command file still leaves an extracted folder, so it is removed first; a deletion
        ' failure only warns and the form still closes.
        If ParseCommandFile(TempDirectoryPath) = False Then
            Me.Hide()
            Try
                Directory.Delete(TempDirectoryPath, True)
            Catch ex As Exception
                MessageBox.Show(My.Resources.str_Could_not_delete_temporary_directory & vbNewLine & TempDirectoryPath & vbNewLine & My.Resources.str_Please_delete_it_manually, My.Resources.str_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
            Me.Close()
            Exit Sub
        End If

        ' =============================================================

        ' Ready for update
        frmMain.SerialPort1.Write({7}, 0, 1)
        ' Waits one second after the ready byte before the first file is sent.
        Thread.Sleep(1000)

        Dim i As Integer

        For i = 0 To NumberOfFilesToUpload - 1
            ' Drops whatever is already buffered on the port, so the reply read below comes after
            ' this file's upload.
            frmMain.SerialPort1.ReadExisting()
            Dim AvailableBytes As Object = frmMain.SerialPort1.BytesToRead

            ' The per-file bar's range is the file's byte count, which UploadFile advances per
            ' chunk.
            ProgressBar_File.maximum = FilesToUpload(i).size
            ProgressBar_File.Value = 0
            ProgressBar_File.refresh()
            Call UploadFile(FilesToUpload(i), ProgressBar_File)
            ProgressBar_File.value = ProgressBar_File.maximum
            ProgressBar_Total.value += 1

            ProgressBar_File.refresh()
            ProgressBar_Total.refresh()

            ' About 100 ms of 1 ms sleeps with DoEvents keeps the form repainting between the
            ' upload and the reply.
            Dim j As Integer
            For j = 1 To 100
                Thread.Sleep(1)
                Application.DoEvents()
            Next j

            AvailableBytes = frmMain.SerialPort1.BytesToRead
            ' Spins, pumping UI events, until at least one reply byte is buffered; this wait also
            ' happens for skipped entries, for which nothing was sent.
            Do Until AvailableBytes <> 0
                Application.DoEvents()
                AvailableBytes = frmMain.SerialPort1.BytesToRead
            Loop

            Dim response As Byte = CByte(frmMain.SerialPort1.ReadByte())
            ' Only the byte 'K' (75) moves on to the next file; any other byte ends the run and
            ' removes the temporary folder.
            If response <> Asc("K") Then
                Me.Hide()
                Try
                    Directory.Delete(TempDirectoryPath, True)
                Catch ex As Exception
                    MessageBox.Show(My.Resources.str_Could_not_delete_temporary_directory & vbNewLine & TempDirectoryPath & vbNewLine & My.Resources.str_Please_delete_it_manually, My.Resources.str_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
                Me.Close()   ' must have been an error of some sort
                Exit Sub
            End If
            
            
        Next i

        Thread.Sleep(1000)

        ' The closing message uses the same header as a file upload, TTI followed by the code
        ' twice, here with code 7.
        frmMain.SerialPort1.Write("TTI")
        frmMain.SerialPort1.Write({7, 7}, 0, 2)

        ProgressBar_Total.Value = ProgressBar_Total.Maximum
        ProgressBar_Total.Refresh()

        Dim k As Integer
        ' A short pump lets the full bars paint before the form is hidden.
        For k = 1 To 100
            Thread.Sleep(2)
            Application.DoEvents()
        Next k

        Me.Hide()

        ' A cleanup failure only warns; the completion message is still shown.
        Try
            Directory.Delete(TempDirectoryPath, True)
        Catch ex As Exception
            MessageBox.Show(My.Resources.str_Could_not_delete_temporary_directory & vbNewLine & TempDirectoryPath & vbNewLine & My.Resources.str_Please_delete_it_manually, My.Resources.str_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        MessageBox.Show(My.Resources.str_Download_Complete & vbNewLine & My.Resources.str_Please_manually_restart_the_instrument, My.Resources.str_Finished, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Me.Close()
    End Sub

    ''' <summary>
    ''' A missing archive returns False before any folder is created; otherwise extraction
    ''' overwrites existing files, and any extraction error is reported, the folder removal is
    ''' attempted, and False is returned.
    ''' </summary>
    Private Function ExtractResourceArchive(ByVal path As String) As Boolean
        If File.Exists(path) = False Then
            MessageBox.Show(My.Resources.str_Could_not_find_file_specified, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Randomize()
        ' Rnd gives a value in [0, 1), so the suffix runs from 1000000 to 9999999; e.g. Rnd 0.5
        ' gives Ceiling(5499999.5) = 5500000.
        Dim TempDirSuffix As Integer = Math.Ceiling(1000000 + (Rnd() * 8999999))
        TempDirectoryPath = "C:\Temp_" & TempDirSuffix.ToString
        Directory.CreateDirectory(TempDirectoryPath)
        Try
            Using zip1 As ZipFile = ZipFile.Read(path)
                zip1.ExtractAll(TempDirectoryPath, ExtractExistingFileAction.OverwriteSilently)
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format(My.Resources.str_There_was_a_problem_extracting_that_zip_file & "  {0}", ex.Message), My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            ' Errors while deleting the partial folder are ignored, so only the extraction error
            ' is reported.
            Try
                Directory.Delete(TempDirectoryPath, True)
            Catch ex2 As Exception
            End Try
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Each line of command.txt is code|relative path|description. A missing or unreadable file, a
    ''' line with fewer than three fields or a non-integer code shows a message and returns False.
    ''' </summary>
    Function ParseCommandFile(ByVal folderPath As String) As Boolean
        Dim commandFilePath As String = folderPath & "\command.txt"
        Dim CommandData As String = ""
        If File.Exists(commandFilePath) = False Then
            MessageBox.Show(My.Resources.str_Upgrade_command_file_was_not_found_in_the_selected_archive, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Try
            CommandData = File.ReadAllText(commandFilePath)
        Catch ex As Exception
            MessageBox.Show(My.Resources.str_Error_reading_command_file, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' Trailing CR and LF are removed first so a final newline adds no empty line; splitting on
        ' CR alone leaves a leading LF on each later line of a CRLF file. An empty file yields one
        ' empty line, which fails the three-field check.
        Dim CommandLines() As String = CommandData.TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(vbCr)
        NumberOfFilesToUpload = CommandLines.Length
        ProgressBar_Total.Maximum = NumberOfFilesToUpload
        Array.Resize(FilesToUpload, NumberOfFilesToUpload)

        Dim i As Integer
        For i = 0 To NumberOfFilesToUpload - 1
            ' E.g. "3|fw.bin|Firmware" gives command 3, path folderPath\fw.bin and description
            ' Firmware; fields past the third are ignored.
            Dim LineSegments() As String = CommandLines(i).Split("|")
            FilesToUpload(i) = New FileToUploadClass
            If LineSegments.Length < 3 Then
                MessageBox.Show("One or more lines in the command file do not contain all three fields.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            Dim command As Integer
            Try
                command = CType(LineSegments(0), Integer)
            Catch x As Exception
                MessageBox.Show("Could not determine the command code for one or more of the commands listed in the command file. Failed to convert command ID String to Integer.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False
            End Try
            FilesToUpload(i).command = command
            FilesToUpload(i).path = folderPath & "\" & LineSegments(1)
            FilesToUpload(i).description = LineSegments(2)
            ' A path resolving outside the extracted folder, or a missing file, becomes a skipped
            ' entry of size 0 rather than an error, so it still counts toward the total bar.
            If IsInsideFolder(folderPath, FilesToUpload(i).path) = False OrElse File.Exists(FilesToUpload(i).path) = False Then
                FilesToUpload(i).skip = True
                FilesToUpload(i).size = 0
            Else
                FilesToUpload(i).skip = False
                Dim informationFile As New FileInfo(FilesToUpload(i).path)
                FilesToUpload(i).size = informationFile.Length
            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Resolves both paths to absolute form and checks the file lies under the folder, ignoring
    ''' case. The appended separator stops C:\Temp_123\x from matching folder C:\Temp_12, and
    ''' C:\Temp_1\..\x.bin resolves to C:\x.bin and fails. Any path error counts as outside.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal folderPath As String, ByVal filePath As String) As Boolean
        Try
            Dim separator As String = System.IO.Path.DirectorySeparatorChar.ToString()
            Dim basePath As String = System.IO.Path.GetFullPath(folderPath).TrimEnd(System.IO.Path.DirectorySeparatorChar) & separator
            Dim fullPath As String = System.IO.Path.GetFullPath(filePath)
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file into memory, sends the TTI header with the command code twice, then the
    ''' length, then the data in chunks with a 100 ms pause after each; skipped entries return at
    ''' once.
    ''' </summary>
    Public Function UploadFile(ByRef file As FileToUploadClass, ByRef ProgressBar As ProgressBar) As Boolean
        If file.skip = True Then Return True

        Dim MyFileStream As New FileStream(file.path, FileMode.Open)
        Dim length As Integer = file.size
        ' The array holds exactly the size measured by ParseCommandFile, so a zero-byte file sends
        ' only the header and length.
        Dim data(length - 1) As Byte
        Dim BytesRead As Integer = 0
        Dim PacketsSent As Integer = 0
        Dim BytesRemaining As Integer = 0
        Dim BytesToSend As Integer = 0
        Dim Checksum As Integer = 0

        MyFileStream.Read(data, 0, length)
        MyFileStream.Close()

        Dim i As Integer
        For i = 0 To data.Length - 1
            Checksum += data(i)
            If Checksum > 65535 Then Checksum = Checksum Mod 65535

        Next i

        TextBox_Status.Text = My.Resources.str_Uploading & " " & file.description
        TextBox_Status.Refresh()
        
        frmMain.SerialPort1.Write("TTI")
        frmMain.SerialPort1.Write({file.command, file.command}, 0, 2)
        Thread.Sleep(1000)
        ' The length goes out most significant byte first; e.g. 70000 (0x00011170) is sent as 0,
        ' 1, 17, 112.
        frmMain.SerialPort1.Write({((length >> 24) And &HFF)}, 0, 1)
        frmMain.SerialPort1.Write({((length >> 16) And &HFF)}, 0, 1)
        frmMain.SerialPort1.Write({((length >> 8) And &HFF)}, 0, 1)
        frmMain.SerialPort1.Write({(length And &HFF)}, 0, 1)
        Thread.Sleep(1000)

        Do While BytesRead < data.Length
            BytesRemaining = data.Length - BytesRead
            ' Chunks are 256 bytes except the last, so PacketsSent * 256 always equals BytesRead;
            ' e.g. 600 bytes go as 256, 256 and 88.
            If BytesRemaining > 256 Then
                BytesToSend = 256
            Else
                BytesToSend = BytesRemaining
            End If
            frmMain.SerialPort1.Write(data, PacketsSent * 256, BytesToSend)
            BytesRead += BytesToSend
            PacketsSent += 1
            If ProgressBar IsNot Nothing Then
                ' The bar's maximum was set to the file size by Main, so the summed chunks fill it
                ' exactly.
                ProgressBar.Value += BytesToSend
            End If
            Thread.Sleep(100)
        Loop

    End Function
End Class

''' <summary>
''' One parsed command line: absolute path, description shown while sending, byte size, command code
''' and whether it is skipped.
''' </summary>
Public Class FileToUploadClass
    Public path As String
    Public description As String
    Public size As Integer
    Public command As Integer
    Public skip As Boolean
End Class
