' Receives files that an instrument sends over the serial link and writes them to disk: trace
' files, OSA and CWDM records, and scope screens, which become bitmap images. Every download
' method reads a header from the shared SerialPortData buffer and then takes one fixed- or
' stated-size block per file. Each block is waited for by calling GetNewBytes while
' Application.DoEvents keeps the form responsive. Progress text reaches the status tooltip through
' Me.Invoke. FileNamePart strips any path from names sent by the instrument, and GetUniqueFilePath
' or an inline loop avoids overwriting trace files.
Imports MyToolbox, System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves each trace in the buffer as a .trc file. The buffer starts with a two-byte big-endian
    ''' file count. Each file then has a four-byte big-endian size followed by that many bytes, and
    ''' its name is embedded 1056 bytes before the end of its data.
    ''' </summary>
    Public Sub DownloadOVXATraceFiles()
        Dim FileDirectory As String = My.Settings.FileDirectory
        Dim FileCount As Integer
        Dim FileSize As Integer
        ' Starts as a one-byte array; it is resized to each file's size before the data is read
        ' into it.
        Dim FileData As Byte() = {0}
        Dim TempResult As Integer
        Dim TempString As String
        ' Holds up to 16 name characters; it is shrunk to the name's length when a null ends the
        ' name early.
        Dim TempChar(15) As Char
        Dim TempIndex As Integer = 1
        Dim TempChar2(255) As Char
        Dim Path As String

        ' Big-endian count: bytes 0x01 and 0x2C give (1 << 8) Or 44 = 300 files.
        FileCount = SerialPortData.Read(0)
        FileCount = FileCount << 8
        FileCount = FileCount Or SerialPortData.Read(1)

        ' A count of zero is handled as one file, so at least one block is always read.
        If FileCount = 0 Then
            FileCount = 1
        End If

        ' Later reads start again at position 0, so the two count bytes are taken off the buffer
        ' first.
        SerialPortData.Remove(0, 1)

        For i = 0 To FileCount - 1

            ' Blocks until the four size bytes have arrived; DoEvents lets the form keep handling
            ' messages while GetNewBytes pulls in more data.
            While SerialPortData.GetWriteIndex < 4
                GetNewBytes(False)
                Application.DoEvents()
            End While

            ' Invoke runs the tooltip update on the form's UI thread, with the position set 30
            ' pixels below the status button.
            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {My.Resources.str_Downloading_trace & " " & (i + 1).ToString & " " & My.Resources.str_of & " " & FileCount.ToString, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})

            ' Four bytes shifted in from most to least significant: 00 01 02 03 gives 0x00010203 =
            ' 66051 bytes.
            FileSize = SerialPortData.Read(0)
            FileSize = FileSize << 8
            FileSize = FileSize Or SerialPortData.Read(1)
            FileSize = FileSize << 8
            FileSize = FileSize Or SerialPortData.Read(2)
            FileSize = FileSize << 8
            FileSize = FileSize Or SerialPortData.Read(3)

            ' Sizes above 241824 stop the whole download with an error box, and no completion
            ' tooltip is shown.
            If FileSize > 241824 Then
                MessageBox.Show("Invalid File Size. Transfer aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Removes the size field so the file data starts at position 0 for the wait and read
            ' below.
            SerialPortData.Remove(0, 3)

            Array.Resize(FileData, FileSize)

            ' Waits until the whole file is in the buffer, counted from position 0.
            While SerialPortData.GetWriteIndex < FileSize
                GetNewBytes(False)
                Application.DoEvents()
            End While

            FileData = SerialPortData.Read(0, FileSize)
            SerialPortData.Remove(0, FileSize - 1)

            ' The name field sits 1056 bytes before the end of the data: for a size of 10000 it
            ' covers bytes 8944 to 8959.
            TempResult = FileSize - 1056

            ' Restores the full 16 slots, because the previous file's name may have shrunk the
            ' array.
            Array.Resize(TempChar, 16)

            ' Copies bytes up to the first null; a name of 16 non-null bytes keeps all 16.
            For a = 0 To 15
                If FileData(TempResult + a) = 0 Then
                    Array.Resize(TempChar, a)
                    Exit For
                End If
                TempChar(a) = ChrW(FileData(TempResult + a))
            Next

            TempString = New String(TempChar)
            ' FileNamePart drops any directory or drive part of the received name, so the file
            ' lands directly in FileDirectory.
            Path = FileDirectory & "\" & FileNamePart(TempString.Trim) & ".trc"

            ' An existing file is never overwritten: T1.trc becomes T1_1.trc, or the next free
            ' number.
            If IO.File.Exists(Path) Then
                Path = GetUniqueFilePath(Path)
            End If

            ' On a save error the user may carry on with the next file; choosing No ends the
            ' method without the completion message.
            Try
                SaveOTDRFileFromOVXAInstrumentFile(Path, FileData, FileSize)
            Catch ex As Exception
                If MessageBox.Show(My.Resources.str_File_transfer_failed__would_you_like_to_continue_the_download & vbCrLf & vbCrLf & My.Resources.str_System_message_follows & vbCrLf & ex.Message, My.Resources.str_Transfer_Error, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End Try

        Next

        Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {My.Resources.str_Download_Complete, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})

    End Sub

    ''' <summary>
    ''' Saves each trace record as a .TRC file and then converts every saved file with
    ''' ConvertTRCToSOR. The header begins at index: bytes index+7 and index+8 hold a big-endian
    ''' file count, and fixed 8448-byte records follow from index+9.
    ''' </summary>
    Public Sub DownloadTraceFiles(index As Integer)
        Dim IndexStart As Integer
        Dim garbage As Integer
        Dim FileCount As Integer
        Dim TempChar(15) As Char
        Dim TempInt As Integer
        Dim SubDir As String
        Dim FileData As Byte()
        Dim GenericChar(255) As Char
        Dim TRCPaths As New Collection
        Dim FileDirectory As String

        ' Keeps the header's start so the whole consumed range can be removed from the buffer at
        ' the end.
        IndexStart = index

        SerialPortData.Read(index, 5)

        FileDirectory = My.Settings.FileDirectory

        garbage = SerialPortData.Read(index + 5)
        garbage = garbage << 8

        garbage = SerialPortData.Read(index + 6)

        ' File count, for example 0x00 0x03 = 3 records.
        FileCount = SerialPortData.Read(index + 7)
        FileCount = FileCount << 8
        FileCount = FileCount Or SerialPortData.Read(index + 8)

        index += 9

        ' As in the other trace download, zero files is handled as one.
        If FileCount = 0 Then
            FileCount = 1
        End If

        For i = 0 To FileCount - 1

            ' Progress text reads, for example, "Downloading trace 2 of 5", and is shown on the UI
            ' thread through Invoke.
            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {"Downloading trace " & (i + 1).ToString & " of " & FileCount.ToString, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})

            ' Waits until a full 8448-byte record lies in the buffer after the current read
            ' position.
            While SerialPortData.GetWriteIndex - index < 8448
                GetNewBytes(False)
                Application.DoEvents()
            End While

            FileData = New Byte(8447) {}
            FileData = SerialPortData.Read(index, 8448)
            ' Resets to 15 characters, because the previous record's name may have shortened the
            ' array.
            Array.Resize(TempChar, 15)

            ' The record's name is at bytes 8128 to 8142 and ends at the first null, when there is
            ' one.
            For a = 0 To 14
                TempChar(a) = ChrW(FileData(8128 + a))
                If TempChar(a) = ChrW(0) Then
                    Array.Resize(TempChar, a)
                    Exit For
                End If
            Next

            ' Only the last path segment of the name is kept.
            SubDir = FileNamePart(New String(TempChar))

            Dim SaveName As String = FileDirectory & "\" & SubDir & ".TRC"
            Dim Appendix = 0
            Dim BaseName As String = SubDir

            ' On a clash, " (n)" goes in front of the first dot of the name, or at its end when it
            ' has none, counting from 0:
            ' "T1.x" becomes "T1 (0).x.TRC", then "T1 (1).x.TRC".
            While IO.File.Exists(SaveName)
                SubDir = BaseName
                GenericChar = Appendix.ToString
                Dim DotIndex As Integer = SubDir.IndexOf(".")
                If DotIndex < 0 Then DotIndex = SubDir.Length
                SubDir = SubDir.Insert(DotIndex, " (")
                SubDir = SubDir.Insert(DotIndex + 2, New String(GenericChar))
                SubDir = SubDir.Insert(DotIndex + GenericChar.Length + 2, ")")
                SaveName = FileDirectory & "\" & SubDir & ".TRC"
                Appendix += 1
            End While

            Array.Resize(GenericChar, 255)

            Dim TempIndex As Integer = 1

            ' If the user declines to continue, the bytes read so far are removed and the method
            ' exits before any conversion runs, so files saved earlier stay as .TRC only.
            Try
                SaveOTDRFileFromOVXInstrumentFile(SaveName, FileData)
            Catch ex As Exception
                If MessageBox.Show(My.Resources.str_File_transfer_failed__would_you_like_to_continue_the_download & vbCrLf & vbCrLf & My.Resources.str_System_message_follows & vbCrLf & ex.Message, My.Resources.str_Transfer_Error, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    index += 8448
                    SerialPortData.Remove(IndexStart, index)
                    Exit Sub
                End If
            End Try

            ' Advances to the next record; the position is tracked here instead of removing bytes
            ' after each record.
            index += 8448
            ' Only successfully saved paths are queued for conversion.
            TRCPaths.Add(SaveName)

        Next

        SerialPortData.Remove(IndexStart, index)

        ' Conversion runs after every record is saved and removed from the buffer; a failure for
        ' one file shows an error and moves on to the next.
        For Each TRCPath As String In TRCPaths
            Try
                ConvertTRCToSOR(TRCPath)
            Catch ex As Exception
                MessageBox.Show(My.Resources.str_Failed_to_convert_trace_to_Telcordia_format, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        Next

        Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {My.Resources.str_Download_Complete, TSB_ConnectionStatus.Bounds.X - 110, TSB_ConnectionStatus.Bounds.Y + 30})

    End Sub

    ''' <summary>
    ''' Reads the whole .trc file as text into a new TraceFile, sets its FilePath, and passes it to
    ''' LoadTraceFile.
    ''' </summary>
    Sub ConvertTRCToSOR(TRCPath As String)
        Dim SorPath As String = Path.GetDirectoryName(TRCPath) & "\" & Path.GetFileNameWithoutExtension(TRCPath) & ".sor"
        Dim TraceStreamReader As System.IO.StreamReader
        Dim ReadTrace As New TraceFile
        ReadTrace.FilePath = TRCPath
        ' The reader is closed right after ReadToEnd, so the file is not held open while
        ' LoadTraceFile runs.
        TraceStreamReader = New StreamReader(TRCPath)
        ReadTrace.FileString = TraceStreamReader.ReadToEnd
        TraceStreamReader.Close()
        LoadTraceFile(ReadTrace)
    End Sub


    ''' <summary>
    ''' Saves scope screens into the folder chosen in FolderBrowserDialog_ScopeSave. After four
    ''' leading bytes and a one-byte count, each screen is a 54912-byte block from position 0. Only
    ''' blocks marked 170 in their first byte are written, as a .bmp named from bytes 1 to 12.
    ''' </summary>
    Sub DownloadScope2Files(index As Integer)
        Dim Bitmap(54911) As Byte
        Dim BinWriter As BinaryWriter
        Dim FileDirectory As String = FolderBrowserDialog_ScopeSave.SelectedPath
        ' Drops the four leading bytes so the file count is at position 0.
        SerialPortData.Remove(0, 4)

        Dim FileCount As Integer = SerialPortData.Read(0)
        SerialPortData.Remove(0)

        ' With a count of zero the loop body never runs.
        For i As Integer = 0 To FileCount - 1
            ' The tooltip variant takes an extra argument, 20000, that the plain
            ' UpdateConnectionToolTip calls do not pass.
            Me.Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), New Object() {My.Resources.str_Downloading_scope_file & " " & (i + 1).ToString & " " & My.Resources.str_of & " " & FileCount.ToString & " to " & FileDirectory, TSB_ConnectionStatus.Bounds.X - 50, TSB_ConnectionStatus.Bounds.Y + 30, 20000})

            ' Waits for one full 54912-byte block at the front of the buffer.
            While SerialPortData.GetWriteIndex < 54912
                GetNewBytes(False)
                Application.DoEvents()
            End While

            Array.Resize(Bitmap, 54912)
            Bitmap = SerialPortData.Read(0, 54912)
            ' Removes the block so the next one starts at position 0 again.
            SerialPortData.Remove(0, 54911)
            ' Blocks without the 170 marker are dropped without writing a file or showing a
            ' message.
            If Bitmap(0) = 170 Then
                Dim TempChar(11) As Char

                TempChar(0) = ChrW(Bitmap(1))
                TempChar(1) = ChrW(Bitmap(2))
                TempChar(2) = ChrW(Bitmap(3))
                TempChar(3) = ChrW(Bitmap(4))
                TempChar(4) = ChrW(Bitmap(5))
                TempChar(5) = ChrW(Bitmap(6))
                TempChar(6) = ChrW(Bitmap(7))
                TempChar(7) = ChrW(Bitmap(8))
                TempChar(8) = ChrW(Bitmap(9))
                TempChar(9) = ChrW(Bitmap(10))
                TempChar(10) = ChrW(Bitmap(11))
                TempChar(11) = ChrW(Bitmap(12))

                ' The 12 name bytes are trimmed and stripped of any path, then ".bmp" is added.
                Dim Name As String = New String(TempChar)
                Name = FileNamePart(Name.Trim)
                Name = Name & ".bmp"

                ' FileMode.Create overwrites a file of the same name; if the file cannot be
                ' opened, the user is told and the next block is handled.
                Try
                    BinWriter = New IO.BinaryWriter(New System.IO.FileStream(FileDirectory & "\" & Name, IO.FileMode.Create))
                Catch ex As Exception
                    MessageBox.Show(My.Resources.str_Scope_file_could_not_be_saved_System_message_follows & vbCrLf & vbCrLf & ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Continue For
                End Try

                ' Writes a fixed 54-byte header before the pixel bytes.
                BinWriter.Write(Convert.ToByte(66))
                BinWriter.Write(Convert.ToByte(77))
                BinWriter.Write(Convert.ToByte(86))
                BinWriter.Write(Convert.ToByte(251))
                BinWriter.Write(Convert.ToByte(2))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(54))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(40))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(240))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(228))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(1))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(24))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(32))
                BinWriter.Write(Convert.ToByte(251))
                BinWriter.Write(Convert.ToByte(2))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))
                BinWriter.Write(Convert.ToByte(0))

                ' Pixel bytes start at offset 23, so 54889 bytes become 164667 output bytes; each
                ' converted value is written three times.
                For a As Integer = 23 To Bitmap.Length - 1
                    Dim Bytecharacter As Byte = ScopeToRGBConvert(Bitmap(a))
                    BinWriter.Write(Bytecharacter)
                    BinWriter.Write(Bytecharacter)
                    BinWriter.Write(Bytecharacter)
                Next

                BinWriter.Close()

            End If

        Next

    End Sub

    ''' <summary>
    ''' Maps a scope byte to a level from 0 to 255: 160 to 175 become 0, and 240 and above become
    ''' 255. Values from 176 to 239 rise in steps of 4, so 200 gives (200 - 176) * 4 = 96 and 239
    ''' gives 252.
    ''' </summary>
    Function ScopeToRGBConvert(val As Byte) As Byte
        If (val >= 160 And val <= 175) Then
            ScopeToRGBConvert = 0
        ElseIf val >= 240 Then
            ScopeToRGBConvert = 255
        Else
            val = val - 176
            val = val * 4
            ScopeToRGBConvert = val
        End If
    End Function

    ''' <summary>
    ''' Saves scope screens as SCOPE1.bmp, SCOPE2.bmp, and so on, in the settings folder. The count
    ''' is at index+3, and each screen is 65120 bytes read from position 0. Every byte is written
    ''' three times to form 195360 pixel bytes after a fixed 54-byte header.
    ''' </summary>
    Sub DownloadScopeFiles(index As Integer)
        Dim AIndex As Integer = 0
        Dim FileCount As Integer = 0
        Dim BinWriter As IO.BinaryWriter
        Dim Name As String
        Dim TempInt As Integer
        Dim TempIndex As Integer = 0
        Dim bitmap(195359) As Byte
        ' The count is a single byte, so at most 255 screens are read.
        FileCount = SerialPortData.Read(index + 3)
        SerialPortData.Remove(0, index + 3)

        Dim SavePath As String = My.Settings.FileDirectory

        ' Numbering starts at 1 so the names read SCOPE1, SCOPE2 and so on; each run overwrites
        ' files from an earlier run with the same numbers.
        For i = 1 To FileCount
            Name = "SCOPE" & System.Convert.ToString(i) & ".bmp"
            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {My.Resources.str_Downloading_scope_file & " " & i.ToString & " " & My.Resources.str_of & " " & FileCount.ToString & " to " & SavePath, TSB_ConnectionStatus.Bounds.X - 50, TSB_ConnectionStatus.Bounds.Y + 30})

            ' Waits until a full 65120-byte screen is in the buffer.
            While SerialPortData.GetWriteIndex < 65120
                GetNewBytes(False)
                Application.DoEvents()
            End While

            TempIndex = 0
            AIndex = 0
            ' Each of the 65120 source bytes fills three consecutive slots, so TempIndex ends at
            ' 195360 and AIndex at 65120.
            While TempIndex < 195359
                TempInt = SerialPortData.Read(AIndex)
                AIndex += 1
                bitmap(TempIndex) = TempInt
                TempIndex += 1
                bitmap(TempIndex) = TempInt
                TempIndex += 1
                bitmap(TempIndex) = TempInt
                TempIndex += 1
            End While

            ' Removes the screen so the next one starts at position 0.
            SerialPortData.Remove(0, 65119)

            Try
                BinWriter = New IO.BinaryWriter(New System.IO.FileStream(SavePath & "\" & Name, IO.FileMode.Create))
            Catch ex As Exception
                MessageBox.Show(My.Resources.str_Scope_file_could_not_be_saved_System_message_follows & vbCrLf & vbCrLf & ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Continue For
            End Try

            BinWriter.Write(Convert.ToByte(66))
            BinWriter.Write(Convert.ToByte(77))
            BinWriter.Write(Convert.ToByte(86))
            BinWriter.Write(Convert.ToByte(251))
            BinWriter.Write(Convert.ToByte(2))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(54))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(40))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(40)) 'Width reversed
            BinWriter.Write(Convert.ToByte(1))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(220)) 'Height reversed
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(1))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(24))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(32))
            BinWriter.Write(Convert.ToByte(251))
            BinWriter.Write(Convert.ToByte(2))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            BinWriter.Write(Convert.ToByte(0))
            ' Writes the tripled pixel array after the header in one call.
            BinWriter.Write(bitmap)
            BinWriter.Close()
        Next
        Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {My.Resources.str_Download_Complete, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})
    End Sub

    ''' <summary>
    ''' Saves OSA records as files named by the instrument. The big-endian file count is in bytes 2
    ''' and 3 of the buffer, and 1056-byte records follow from byte 4. Each record is written to
    ''' disk whole.
    ''' </summary>
    Public Sub DownloadOSAFiles()
        Dim index As Integer
        Dim filecount As Integer
        Dim FileNames(filecount, 1056) As Byte
        Dim FileName As String
        Dim ASE As New System.Text.ASCIIEncoding
        Dim SavePath As String = My.Settings.FileDirectory
        Dim temp As Integer

        temp = SerialPortData.Read(index)
        temp = temp << 8

        temp = SerialPortData.Read(index + 1)

        ' Unlike the trace downloads, a count of zero here means no files are read.
        filecount = SerialPortData.Read(index + 2)
        filecount = filecount << 8
        filecount = filecount Or SerialPortData.Read(index + 3)

        index = index + 4

        For i = 0 To filecount - 1
            Dim tempName(13) As Byte

            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {"Downloading OSA file " & (i + 1).ToString & " of " & filecount.ToString, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})

            ' Waits until a full 1056-byte record lies beyond the current position.
            While SerialPortData.GetWriteIndex - index < 1056
                GetNewBytes(False)
                Application.DoEvents()
            End While

            Dim fi() As Byte
            ReDim fi(1056)
            fi = SerialPortData.Read(index, 1056)
            index = index + 1056

            ' Up to 13 name bytes from the start of the record, stopping at the first null; unused
            ' slots stay zero.
            For a = 0 To 12
                If fi(a) = 0 Then
                    Exit For
                End If
                tempName(a) = fi(a)
            Next

            FileName = ASE.GetString(tempName)
            ' Trailing zero bytes left in the 14-byte name buffer are trimmed before any path is
            ' stripped.
            FileName = FileNamePart(FileName.Trim(Chr(0)))

            Try
                ' File.Create replaces an existing file of the same name, and a save error stops
                ' the remaining downloads.
                Dim OSATrace As IO.FileStream = IO.File.Create(SavePath & "\" & FileName)
                OSATrace.Write(fi, 0, 1056)
                OSATrace.Close()
                OSATrace.Dispose()
            Catch ex As Exception
                MessageBox.Show("An error occured while saving the file. System message follows:" & vbCrLf & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit For
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Works like DownloadOSAFiles, except that the records are 320 bytes. The count is in bytes 2
    ''' and 3, and the name is the first 13 bytes of each record, up to the first null.
    ''' </summary>
    Public Sub DownloadCWDMFiles()
        Dim index As Integer
        Dim filecount As Integer
        Dim FileNames(filecount, 318) As Byte
        Dim FileName As String
        Dim ASE As New System.Text.ASCIIEncoding
        Dim SavePath As String = My.Settings.FileDirectory
        Dim temp As Integer

        temp = SerialPortData.Read(index)
        temp = temp << 8

        temp = SerialPortData.Read(index + 1)

        filecount = SerialPortData.Read(index + 2)
        filecount = filecount << 8
        filecount = filecount Or SerialPortData.Read(index + 3)

        index = index + 4

        For i = 0 To filecount - 1
            Dim tempName(13) As Byte

            Me.Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), New Object() {"Downloading OSA file " & (i + 1).ToString & " of " & filecount.ToString, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})

            ' Waits until a full 320-byte record lies beyond the current position.
            While SerialPortData.GetWriteIndex - index < 320
                GetNewBytes(False)
                Application.DoEvents()
            End While

            Dim fi() As Byte
            ReDim fi(320)
            fi = SerialPortData.Read(index, 320)
            index = index + 320

            For a = 0 To 12
                If fi(a) = 0 Then
                    Exit For
                End If
                tempName(a) = fi(a)
            Next

            FileName = ASE.GetString(tempName)
            FileName = FileNamePart(FileName.Trim(Chr(0)))

            Try
                ' Existing files are replaced, and the first save error ends the loop.
                Dim OSATrace As IO.FileStream = IO.File.Create(SavePath & "\" & FileName)
                OSATrace.Write(fi, 0, 320)
                OSATrace.Close()
                OSATrace.Dispose()
            Catch ex As Exception
                MessageBox.Show("An error occured while saving the file. System message follows:" & vbCrLf & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit For
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Returns the text after the last \, / or :. For example, "A:\X\T1" gives "T1"; with none of
    ''' these, Cut is -1 and the whole name is kept.
    ''' </summary>
    Private Function FileNamePart(Name As String) As String
        Dim Cut As Integer = Name.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
        Return Name.Substring(Cut + 1)
    End Function

    ''' <summary>
    ''' Finds a free name by adding _1, _2 and so on before the extension: C:\d\T1.trc becomes
    ''' C:\d\T1_1.trc, or the first number not yet taken.
    ''' </summary>
    Function GetUniqueFilePath(Path As String) As String
        Dim Appendix = 1
        ' Cuts the path at the start of the file name, leaving the directory with its trailing
        ' separator. IO.Path is spelled out because the parameter named Path hides the imported
        ' Path class.
        Dim SavePath As String = Path.Remove(Path.IndexOf(IO.Path.GetFileName(Path)))
        Dim FullPath As String = SavePath & IO.Path.GetFileNameWithoutExtension(Path) & "_" & Appendix.ToString & IO.Path.GetExtension(Path)

        While My.Computer.FileSystem.FileExists(FullPath)
            Appendix += 1
            FullPath = SavePath & IO.Path.GetFileNameWithoutExtension(Path) & "_" & Appendix.ToString & IO.Path.GetExtension(Path)
        End While

        Return FullPath
    End Function

End Class
