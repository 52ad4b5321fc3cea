Imports System.IO
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

#Region "7000A"
    ''' <summary>
    ''' Tells whether filePath resolves to something strictly below folderPath. GetFullPath resolves
    ''' "..", so for folder C:\Data a received name such as "..\x" yields C:\x.lts and fails the
    ''' check. The added "\" stops C:\Data2\a from matching C:\Data, and the length test rejects the
    ''' folder itself. Case is ignored, matching Windows path rules.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal folderPath As String, ByVal filePath As String) As Boolean
        Dim baseFull As String = Path.GetFullPath(folderPath + "\")
        Dim fileFull As String = Path.GetFullPath(filePath)
        Return fileFull.Length > baseFull.Length AndAlso fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Reads one LTS file from SerialPortData: a length byte, that many name bytes, a four-byte
    ''' big-endian size, then the body. Each field is read from index 0 and then removed, so every
    ''' read relies on the previous field already being gone. The body is written under
    ''' My.Settings.FileDirectory as name.lts and is added to the file list only if that write
    ''' succeeds.
    ''' </summary>
    Public Sub Download7000ALTSFile()
        ' Invoke runs the tooltip update on the thread that owns the form. The tooltip is hidden
        ' again once the whole body has been read.
        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), "Downloading LTS file", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000)

        Dim FolderPath As String = My.Settings.FileDirectory
        Dim SaveFilePath As String
        Dim FileLen As Int32
        Dim FileNameBuf1(1) As Byte
        Dim FileNameLen As Int32
        Dim FileNameBuf2(1) As Byte

        Dim j As Int32
        Dim ReadByte_LTS_Header As Byte
        Dim BufferedBytesNeeded As Int32
        Dim FileName As String

        'Get File Name Len
        FileNameLen = SerialPortData.Read(0)
        ' Remove(0, n - 1) drops n bytes from the front throughout this file, as with the four
        ' size bytes below; here n is 1, the length byte.
        SerialPortData.Remove(0, 0)
        ' Sized to the full name field, before any NUL terminator is found.
        Array.Resize(FileNameBuf1, FileNameLen)

        '****************************************************************************
        'Wait for RX Buf to fill with File Name
        '****************************************************************************
        BufferedBytesNeeded = FileNameLen + 4                                           'FileNameLen + 4 bytes (4 bytes containing file length)
        ' Pulls serial data until enough bytes are buffered and ends only when that count is
        ' reached. DoEvents lets other UI events and handlers run in the middle of this download.
        While SerialPortData.GetWriteIndex() < BufferedBytesNeeded
            GetNewBytes(False)
            My.Application.DoEvents()
        End While
        '****************************************************************************
        'Get File Name
        '****************************************************************************
        For j = 0 To FileNameLen - 1
            ' Copies name bytes up to the first NUL. After the loop j is the name length: either
            ' the NUL's index, or FileNameLen when the field has no NUL, because a For loop leaves
            ' its counter one past the end.
            ReadByte_LTS_Header = SerialPortData.Read(j)
            If ReadByte_LTS_Header = 0 Then
                Exit For
            Else
                FileNameBuf1(j) = ReadByte_LTS_Header
            End If
        Next

        ' Drops the whole name field, including any padding after the NUL, so the four size bytes
        ' sit at index 0.
        SerialPortData.Remove(0, FileNameLen - 1)      'remove File Name Length Byte
        ' Example: an 8-byte field holding "ABC" followed by NULs gives j = 3, and the later
        ' resize trims FileNameBuf1 to "ABC".
        FileNameLen = j                                'adjust file name length if it was terminated early

        '****************************************************************************
        'Get File Len
        '****************************************************************************
        FileLen = SerialPortData.Read(0)
        ' Builds the size big-endian. Bytes 00 00 01 2C give ((0·256 + 0)·256 + 1)·256 + 44 = 300.
        FileLen = FileLen << 8
        FileLen = FileLen Or SerialPortData.Read(1)
        FileLen = FileLen << 8
        FileLen = FileLen Or SerialPortData.Read(2)
        FileLen = FileLen << 8
        FileLen = FileLen Or SerialPortData.Read(3)

        SerialPortData.Remove(0, 3)                    'remove File Len Bytes

        '****************************************************************************
        'Wait for RX Buf to fill with rest of file
        '****************************************************************************
        Array.Resize(FileNameBuf2, FileLen)
        ' After the removals the body starts at index 0, so the wait target is just FileLen.
        BufferedBytesNeeded = FileLen

        While SerialPortData.GetWriteIndex() < BufferedBytesNeeded
            GetNewBytes(False)
            My.Application.DoEvents()
        End While
        '****************************************************************************
        'Get rest of file
        '****************************************************************************
        For j = 0 To FileLen - 1
            ' FileNameBuf2 holds the file body despite its name, and it is written to disk
            ' unchanged.
            FileNameBuf2(j) = SerialPortData.Read(j)
        Next

        ' Drops the body so whatever the instrument sends next starts at index 0.
        SerialPortData.Remove(0, FileLen - 1)          'remove file bytes
        ' Trims the name buffer to the length found before the NUL, so no NUL bytes reach the file
        ' name.
        Array.Resize(FileNameBuf1, FileNameLen)

        FileName = System.Text.Encoding.ASCII.GetString(FileNameBuf1)
        ' The name comes straight from the instrument, which is why IsInsideFolder checks the path
        ' before anything is written.
        SaveFilePath = FolderPath + "\" + FileName + ".lts"

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        Try
            ' If the name is rejected or the write fails, the error is shown and the method
            ' returns without adding a list entry. The serial data has already been consumed in
            ' either case.
            If Not IsInsideFolder(FolderPath, SaveFilePath) Then
                Throw New IOException("Invalid file name received from the instrument: " & FileName)
            End If
            IO.File.WriteAllBytes(SaveFilePath, FileNameBuf2)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        FileList_AddNewEntry(SaveFilePath)

    End Sub
    ''' <summary>
    ''' Receives a scope screen in the same framing as Download7000ALTSFile. It then treats the body
    ''' as packed R, G, B triplets for a 240 × 200 image and saves it as name.bmp. A full frame is
    ''' 240 × 200 × 3 = 144000 bytes.
    ''' </summary>
    Public Sub Download7000ASCPFile()
        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), "Downloading Scope file", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000)

        Dim FolderPath As String = My.Settings.FileDirectory
        Dim SaveFilePath As String
        Dim FileLen As Int32
        Dim FileNameBuf1(1) As Byte
        Dim FileNameLen As Int32
        Dim FileNameBuf2(1) As Byte

        Dim j As Int32
        Dim ReadByte_LTS_Header As Byte
        Dim BufferedBytesNeeded As Int32
        Dim FileName As String
        Dim image As Bitmap


        'Get File Name Len
        FileNameLen = SerialPortData.Read(0)
        SerialPortData.Remove(0, 0)
        Array.Resize(FileNameBuf1, FileNameLen)

        '****************************************************************************
        'Wait for RX Buf to fill with File Name
        '****************************************************************************
        BufferedBytesNeeded = FileNameLen + 4                                           'FileNameLen + 4 bytes (4 bytes containing file length)
        While SerialPortData.GetWriteIndex() < BufferedBytesNeeded
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        '****************************************************************************
        'Get File Name
        '****************************************************************************
        For j = 0 To FileNameLen - 1
            ReadByte_LTS_Header = SerialPortData.Read(j)
            If ReadByte_LTS_Header = 0 Then
                Exit For
            Else
                FileNameBuf1(j) = ReadByte_LTS_Header
            End If

        Next

        SerialPortData.Remove(0, FileNameLen - 1)      'remove File Name Length Byte

        FileNameLen = j                                'adjust file name length if it was terminated early

        '****************************************************************************
        'Get File Len
        '****************************************************************************
        FileLen = SerialPortData.Read(0)
        FileLen = FileLen << 8
        FileLen = FileLen Or SerialPortData.Read(1)
        FileLen = FileLen << 8
        FileLen = FileLen Or SerialPortData.Read(2)
        FileLen = FileLen << 8
        FileLen = FileLen Or SerialPortData.Read(3)

        SerialPortData.Remove(0, 3)                    'remove File Len Bytes

        '****************************************************************************
        'Wait for RX Buf to fill with rest of file
        '****************************************************************************
        Array.Resize(FileNameBuf2, FileLen)
        BufferedBytesNeeded = FileLen

        While SerialPortData.GetWriteIndex() < BufferedBytesNeeded
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        '****************************************************************************
        'Get rest of file
        '****************************************************************************
        For j = 0 To FileLen - 1
            FileNameBuf2(j) = SerialPortData.Read(j)
        Next

        SerialPortData.Remove(0, FileLen - 1)          'remove file bytes
        Array.Resize(FileNameBuf1, FileNameLen)

        FileName = System.Text.Encoding.ASCII.GetString(FileNameBuf1)
        SaveFilePath = FolderPath + "\" + FileName + ".bmp"

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        'this machine seems to have vertical scan lines, go figure
        image = New Bitmap(240, 200, System.Drawing.Imaging.PixelFormat.Format24bppRgb)

        ' Each pass consumes three bytes: j is advanced twice inside the body and once more by
        ' Next, so j is a multiple of 3 at the top of each pass.
        For j = 0 To FileLen - 1

            ' Pixels fill row by row. For example, j = 723 is pixel 241, which gives row 1 and
            ' column 1. j / 3 is a Double, but it is whole here because j is a multiple of 3.
            Dim row As Integer = Math.Floor(j / 3 / 240)
            Dim column As Integer = (j / 3) - (row * 240)

            Dim R As Integer = FileNameBuf2(j)
            j += 1
            Dim G As Integer = FileNameBuf2(j)
            j += 1
            Dim B As Integer = FileNameBuf2(j)

            ' Bytes arrive in R, G, B order, and alpha is fixed at 255.
            image.SetPixel(column, row, Color.FromArgb(&HFF, R, G, B))

        Next

        ' Exit Sub inside Catch still runs Finally, so the bitmap is disposed on every path out of
        ' this block.
        Try
            If Not IsInsideFolder(FolderPath, SaveFilePath) Then
                Throw New IOException("Invalid file name received from the instrument: " & FileName)
            End If
            image.Save(SaveFilePath, Imaging.ImageFormat.Bmp)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            image.Dispose()
        End Try

        FileList_AddNewEntry(SaveFilePath)

    End Sub

#End Region

#Region "7800OSA"
    ''' <summary>
    ''' Downloads a batch of 156-byte OSA records. Bytes 2 and 3 give the record count big-endian
    ''' (00 03 means 3), and records follow from index 4. Unlike the 7000A routines, this one leaves
    ''' the buffer in place and walks it by LoopIndex, so record i starts at 4 + 156·i.
    ''' </summary>
    Public Sub Download7800OSAFiles()

        Dim j As Int32
        Dim B1 As Int32
        Dim B_ha As Int32

        Dim TotalNumberOfFiles As Integer = 0

        Dim LoopIndex As Integer = 0
        Dim ASCIIDecoder As New ASCIIEncoding
        Dim FileName As String
        Dim Filepath As String = My.Settings.FileDirectory

        B1 = SerialPortData.Read(LoopIndex)
        B_ha = B1 << 8
        B1 = SerialPortData.Read(LoopIndex + 1)
        TotalNumberOfFiles = SerialPortData.Read(LoopIndex + 2)
        TotalNumberOfFiles = TotalNumberOfFiles << 8
        TotalNumberOfFiles = TotalNumberOfFiles Or SerialPortData.Read(LoopIndex + 3)

        LoopIndex = LoopIndex + 4

        For i = 0 To TotalNumberOfFiles - 1

            Dim TempArr(13) As Byte
            Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), "Downloading OSA file " & (i + 1).ToString & " of " & TotalNumberOfFiles.ToString, TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30)

            ' Waits until a whole record is buffered past LoopIndex, pumping UI messages while it
            ' waits.
            While (SerialPortData.GetWriteIndex() - LoopIndex) < 156
                GetNewBytes(False)
                My.Application.DoEvents()
            End While

            Dim FileBuf(156) As Byte

            ' The 157-byte array declared above is replaced by the array Read returns.
            FileBuf = SerialPortData.Read(LoopIndex, 156)
            LoopIndex = LoopIndex + 156

            'Build up file name
            For j = 0 To 12

                ' The name is at most the first 13 bytes and stops at the first NUL. TempArr keeps
                ' NULs in its unused tail, which the Trim below removes.
                If (FileBuf(j) = 0) Then Exit For
                TempArr(j) = FileBuf(j)

            Next j

            FileName = ASCIIDecoder.GetString(TempArr)
            ' Example: "ABC" followed by zeros decodes as "ABC" plus trailing NUL characters, and
            ' this Trim leaves "ABC".
            FileName = FileName.Trim(vbNullChar)

            ' The name is used as given, with no extension added. The whole 156-byte record, name
            ' bytes included, becomes the file's contents.
            Try
                'Save file
                If Not IsInsideFolder(Filepath, Filepath + "\" + FileName) Then
                    Throw New IOException("Invalid file name received from the instrument: " & FileName)
                End If
                Dim fileStream As FileStream = File.Create(Filepath + "\" + FileName)
                fileStream.Write(FileBuf, 0, 156)
                fileStream.Close()
                fileStream.Dispose()

            Catch ex As Exception
                MessageBox.Show("An error occured while saving the file. System message follows:" + vbCrLf + vbCrLf + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A failure ends the batch, and later records are not read.
                Exit For
            End Try

        Next i

    End Sub
    ''' <summary>
    ''' Saves each scope frame as SCOPE1.bmp, SCOPE2.bmp and so on. The first buffered byte is the
    ''' frame count. Each frame is 65120 bytes, one gray level per pixel, and each byte is widened
    ''' to three equal bytes, giving 65120 × 3 = 195360 bytes, the size of PixelBuffer.
    ''' </summary>
    Public Sub Download7800ScopeFiles()
        Dim TotalScopeFrames As Integer = 0             'how many different scope's are we going to download (were different scopes even implemented on the 7800?)
        Dim BitmapByte As Integer                       'the current byte being read
        Dim j As Integer = 0
        Dim ByteIndex As Integer = 0
        Dim PixelBuffer(195359) As Byte
        Dim ScopeWriter As BinaryWriter
        Dim ScopeFileName As String
        Dim LoopIndex_1 As Integer
        Dim FilePath As String = My.Settings.FileDirectory

        TotalScopeFrames = SerialPortData.Read(0)
        ' Removes the count byte so that each frame's data begins at index 0.
        SerialPortData.Remove(0)

        For LoopIndex_1 = 1 To TotalScopeFrames

            ScopeFileName = "SCOPE" & Convert.ToString(LoopIndex_1) & ".bmp"

            Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), "Downloading Scope File " & LoopIndex_1.ToString & " of " & TotalScopeFrames.ToString & " to " & FilePath, TSB_ConnectionStatus.Bounds.X - 50, TSB_ConnectionStatus.Bounds.Y + 30)

            'Waits for the entire scope
            While (SerialPortData.GetWriteIndex() < 65120)
                GetNewBytes(False)
                My.Application.DoEvents()
            End While

            ' ByteIndex walks the frame while j walks PixelBuffer three times as fast.
            j = 0

            ByteIndex = 0
            ' With j stepping by 3, the last pass starts at 195357 and fills 195357 to 195359. All
            ' 65120 source bytes are used, and j ends at 195360.
            While j < 195360 - 1
                BitmapByte = SerialPortData.Read(ByteIndex)
                ByteIndex = ByteIndex + 1

                PixelBuffer(j) = BitmapByte
                j = j + 1
                PixelBuffer(j) = BitmapByte
                j = j + 1
                PixelBuffer(j) = BitmapByte
                j = j + 1
            End While

            'We've read the bytes for this scope frame now remove them from the ring buffer
            SerialPortData.Remove(0, 65119)
            ' The frame has already been removed from the buffer, so if the file cannot be created
            ' that frame is lost and the loop moves on to the next one.
            Try
                ScopeWriter = New BinaryWriter(New FileStream(FilePath & "\" & ScopeFileName, FileMode.Create))
            Catch ex As Exception
                MessageBox.Show("Scope file could not be saved, system message follows:" & vbCrLf & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Continue For
            End Try

            ' A fixed header, the same for every frame, is written byte by byte ahead of the pixel
            ' data.
            ScopeWriter.Write(Convert.ToByte(&H42))
            ScopeWriter.Write(Convert.ToByte(&H4D))
            ScopeWriter.Write(Convert.ToByte(&H56))
            ScopeWriter.Write(Convert.ToByte(&HFB))
            ScopeWriter.Write(Convert.ToByte(&H2))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H36))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H28))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H28))
            ScopeWriter.Write(Convert.ToByte(&H1))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&HDC))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H1))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H18))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H20))
            ScopeWriter.Write(Convert.ToByte(&HFB))
            ScopeWriter.Write(Convert.ToByte(&H2))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(Convert.ToByte(&H0))
            ScopeWriter.Write(PixelBuffer)
            ' Closing the BinaryWriter also closes the FileStream it wraps.
            ScopeWriter.Close()
        Next

        ' Shown after the last frame, including when some frame files could not be created.
        Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), "Scope file download complete!", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30)

    End Sub
#End Region

#Region "8100OSA"
    ''' <summary>
    ''' Reads one 1056-byte OSA record, takes its name from up to 17 bytes starting at offset 32,
    ''' and saves the whole record as name.osa.
    ''' </summary>
    Public Sub Download8100OSAFile()

        Dim SaveFilePath As String
        Dim OSA_Buf(16) As Byte        '17 bytes
        Dim OSA_Name As String
        Dim j As Int32
        Dim B_ha(1055) As Byte
        Dim ReadByte_OSA_File As Byte
        Dim FilePath As String = My.Settings.FileDirectory

        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), "Downloading file", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000)

        ' Blocks until the full record is buffered, pumping UI messages in between; the loop ends
        ' only when that count is reached.
        While SerialPortData.GetWriteIndex() < 1056
            GetNewBytes(False)
            My.Application.DoEvents()
        End While

        For j = 0 To 1055
            B_ha(j) = SerialPortData.Read(j)
        Next

        ' Drops all 1056 bytes at once, so the next transfer starts at index 0.
        SerialPortData.Remove(0, 1055)

        ' After the loop j is the name length: the NUL's position, or 17 if none of the 17 bytes
        ' is zero. Example: "TRACE1" with a NUL at offset 38 gives j = 6.
        For j = 0 To 16
            ReadByte_OSA_File = B_ha(j + 32)
            If (ReadByte_OSA_File = 0) Then Exit For
            OSA_Buf(j) = ReadByte_OSA_File
        Next

        Array.Resize(OSA_Buf, j)
        OSA_Name = System.Text.Encoding.ASCII.GetString(OSA_Buf)
        SaveFilePath = FilePath + "\" + OSA_Name + ".osa"

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        Try
            If Not IsInsideFolder(FilePath, SaveFilePath) Then
                Throw New IOException("Invalid file name received from the instrument: " & OSA_Name)
            End If
            ' Unlike the 7000A downloads, a successful save here adds no entry to the file list.
            IO.File.WriteAllBytes(SaveFilePath, B_ha)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region


#Region "Print and PrintPreview"
    ''' <summary>
    ''' If the selected tab index is outside 0 to 2, nothing is printed.
    ''' </summary>
    Public Sub Print()
        Select Case Tab_Control.SelectedIndex
            Case 0 '                                                        OTDR
                OTDR_Print()
            Case 1 '                                                        OSA
                OSA_Print()
            Case 2 '                                                        LTS
                LTS_Print()
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same tab mapping as Print; a tab outside 0 to 2 opens no preview.
    ''' </summary>
    Public Sub PrintPreview()
        Select Case Tab_Control.SelectedIndex
            Case 0 '                                                        OTDR
                OTDR_PrintPreview()
            Case 1 '                                                        OSA
                OSA_PrintPreview()
            Case 2 '                                                        LTS
                LTS_PrintPreview()
        End Select
    End Sub

#End Region

#Region "OTDR"
    ''' <summary>
    ''' Declared without a return type, so the result is Object. Callers reach PrintDocument by late
    ''' binding, which is checked only at run time.
    ''' </summary>
    Private Function OTDR_CreatePrintObject(ByVal tracePath As String)
        Return New clsPrintOTDRNew(tracePath)
    End Function


    ''' <summary>
    ''' This overload is chosen when a List(Of String) is passed, so one print object covers several
    ''' trace files.
    ''' </summary>
    Private Function OTDR_CreatePrintObject(ByVal tracePaths As List(Of String))
        Return New clsPrintOTDRNew(tracePaths)
    End Function

    ''' <summary>
    ''' Prints only the graph's primary trace, even when several traces are loaded.
    ''' </summary>
    Public Sub OTDR_Print(Optional ByVal DifferentSettings As Boolean = False, Optional ByVal PrintSettings As System.Drawing.Printing.PrinterSettings = Nothing)

        If OTDR.Graph.LoadedTraces.Count = 0 Then
            MessageBox.Show("There are no traces loaded to the graph. At least one trace must be loaded to the graph to print a report.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The print object is built before the dialog opens, so it is created even when the user
        ' cancels.
        Dim PrintObject = OTDR_CreatePrintObject(OTDR.Graph.PrimaryTrace.FilePath)

        PrintDialog1.UseEXDialog = False

        If PrintDialog1.ShowDialog() = DialogResult.OK Then

            ' Settings are copied from the dialog onto the document before Print, so the chosen
            ' printer is used.
            PrintObject.PrintDocument.PrinterSettings = PrintDialog1.PrinterSettings
            PrintDialog1.Document = PrintObject.PrintDocument

            PrintDialog1.Document.Print()

        End If

    End Sub

    ''' <summary>
    ''' With traces loaded, previews the primary trace and ignores the list selection. With none
    ''' loaded, previews every selected file list entry, using each item's Name as its path.
    ''' </summary>
    Public Sub OTDR_PrintPreview()
        If OTDR.Graph.LoadedTraces.Count = 0 Then

            If ListView_FileList.SelectedItems.Count = 0 Then

                MessageBox.Show("There are no traces loaded to the graph. At least one trace must be loaded to the graph to print a report.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            Else
                Dim files As New List(Of String)

                For Each listviewItem As ListViewItem In ListView_FileList.SelectedItems
                    files.Add(listviewItem.Name)
                Next

                Dim PrintObject = OTDR_CreatePrintObject(files)

                PrintPreviewDialog1.Document = PrintObject.PrintDocument
                PrintPreviewDialog1.ShowDialog()
                Exit Sub
            End If


        End If

        Dim PrintObject2 = OTDR_CreatePrintObject(OTDR.Graph.PrimaryTrace.FilePath)

        PrintPreviewDialog1.Document = PrintObject2.PrintDocument
        PrintPreviewDialog1.ShowDialog()

    End Sub

    ''' <summary>
    ''' Prints every selected file list entry in one job, identified by each item's Name.
    ''' ClearTraces runs afterwards whether the print dialog was accepted or cancelled, but not when
    ''' nothing was selected.
    ''' </summary>
    Public Sub OTDR_PrintBatch()
        Dim Files As New List(Of String)
        If ListView_FileList.SelectedItems.Count = 0 Then
            MessageBox.Show("No files are selected. In order to perform a batch print at least one file must be selected in the file list." & vbCrLf & vbCrLf & "To select multiple files in the file list simply hold the control key while clicking each file.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else

            For Each listviewItem As ListViewItem In ListView_FileList.SelectedItems
                Files.Add(listviewItem.Name)
            Next

            Dim PrintObject = OTDR_CreatePrintObject(Files)

            If PrintDialog1.ShowDialog() = DialogResult.OK Then
                PrintObject.PrintDocument.PrinterSettings = PrintDialog1.PrinterSettings
                ' Set after ShowDialog has returned, so it affects only later showings of
                ' PrintDialog1.
                PrintDialog1.UseEXDialog = False
                PrintDialog1.Document = PrintObject.PrintDocument
                PrintDialog1.Document.Print()
            End If

        End If

        ClearTraces()

    End Sub

#End Region

End Class
