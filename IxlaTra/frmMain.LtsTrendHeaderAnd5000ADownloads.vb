Imports System.Net.Security
Imports System.Runtime.Remoting
Imports ZedGraph
Imports Ionic.Zip
Imports IxlaTra.SRSAutomation

Imports System.Drawing.Printing
Imports System.Drawing
Imports System.IO.Ports
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Draws the first-page header of a trend report and records where the body should start. The
    ''' logo and pass/fail mark go at the top margin, then a title line, a grid of header fields and
    ''' a notes box. printVars is ByRef, so its cellHeight, cursor and printed flags are seen by the
    ''' caller after this returns.
    ''' </summary>
    Sub LTS_PrintHeader_Trend(e As PrintPageEventArgs, ByRef printVars As Struct_PrintVars_LTS)

        Dim posLeft As Integer = e.MarginBounds.Left
        Dim posTop As Integer = e.MarginBounds.Top
        ' halfWidth splits the printable width into two equal columns for the paired cells below,
        ' e.g. a 650-unit margin width gives two 325-unit cells.
        Dim halfWidth As Double = (e.MarginBounds.Right - e.MarginBounds.Left) / 2
        Dim thirdWidth As Double = (e.MarginBounds.Right - e.MarginBounds.Left) / 4

        ' A logo file under the user's Documents folder takes priority over the built-in image.
        If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\logo") Then 'custom logo file exists, import that one
            Try
                Dim code As Bitmap = New Bitmap(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\logo")

                Dim imwdth As Object = code.Width
                Dim imhgt As Object = code.Height
                ' The logo is scaled to a fixed height of 30 while keeping its aspect ratio, e.g.
                ' a 300x100 bitmap has a ratio of 3 and is drawn at 90x30.
                Dim imRatio As Double = imwdth / imhgt
                imhgt = 30
                imwdth = Convert.ToInt32(30 * imRatio)

                e.Graphics.DrawImage(code, e.MarginBounds.Left, e.MarginBounds.Top, imwdth, imhgt)
                ' The bitmap is disposed right after drawing so the logo file is not held open
                ' between pages or prints.
                code.Dispose()
            Catch ex As Exception
                ' If the custom file cannot be loaded as a bitmap, the built-in image is drawn at
                ' its own size, the same as when no custom file exists.
                Dim imwdth As Object = My.Resources.trendPrintFooterS.Size.Width
                Dim imhgt As Object = My.Resources.trendPrintFooterS.Size.Height

                e.Graphics.DrawImage(My.Resources.trendPrintFooterS, e.MarginBounds.Left, e.MarginBounds.Top, imwdth, imhgt)
            End Try
        Else 'no custom logo, use default
            Dim imwdth As Object = My.Resources.trendPrintFooterS.Size.Width
            Dim imhgt As Object = My.Resources.trendPrintFooterS.Size.Height

            e.Graphics.DrawImage(My.Resources.trendPrintFooterS, e.MarginBounds.Left, e.MarginBounds.Top, imwdth, imhgt)
        End If

        'pass/fail
        If printVars.file.testStandard <> 255 Then
            ' The result starts as pass, and a single failing measurement is enough to turn it
            ' into fail.
            Dim tempPassWL As Object = True

            For i As Integer = 0 To 3
                ' Only the first four measurement slots are checked, and any slot whose wavelength
                ' is 0 or 65535 is skipped. If every slot is skipped, the report shows the pass
                ' mark.
                If Not (printVars.file.measurements(i).wavelength = 0 Or printVars.file.measurements(i).wavelength = 65535) Then
                    If printVars.file.measurements(i).pass = False Then
                        tempPassWL = False
                        Exit For
                    End If
                End If
            Next

            If tempPassWL Then
                ' The mark sits 50 units left of the right margin, on the same top line as the
                ' logo.
                e.Graphics.DrawImage(My.Resources.passCheck, e.MarginBounds.Right - 50, e.MarginBounds.Top)
            Else
                e.Graphics.DrawImage(My.Resources.failX, e.MarginBounds.Right - 50, e.MarginBounds.Top)
            End If
        End If

        ' Moves below the logo row before drawing the title.
        posTop += 60

        'report title
        Dim tempStrings As String() = New String(11) {}
        ' Slots 4 and 6 are never filled or drawn, so the grid below uses only the remaining
        ' indices.
        tempStrings(0) = "Company Name: " & printVars.file.HeaderInfo.Company
        tempStrings(1) = "Customer: " & printVars.file.HeaderInfo.Customer
        tempStrings(2) = "Test Date: " & printVars.file.HeaderInfo.TestDate
        tempStrings(3) = "Operator: " & printVars.file.HeaderInfo._Operator
        tempStrings(5) = "Fiber Type: " & printVars.file.HeaderInfo.FiberType
        tempStrings(7) = "Cable Type: " & printVars.file.HeaderInfo.CableType
        tempStrings(8) = "Cable ID: " & printVars.file.HeaderInfo.CableID
        tempStrings(9) = "Location From: " & printVars.file.HeaderInfo.LocationFrom
        tempStrings(10) = "Fiber ID: " & printVars.file.HeaderInfo.FiberID
        tempStrings(11) = "Location To: " & printVars.file.HeaderInfo.LocationTo

        Dim tempNotes As String = printVars.file.HeaderInfo.Notes

        Dim Blue As New SolidBrush(Color.FromArgb(20, 60, 144))
        ' The title ends with the file name only, without its directory, taken from the loaded
        ' file's path.
        e.Graphics.DrawString("PM Certification Report - " & IO.Path.GetFileName(printVars.file.LoadedFilePath), printVars.subtitleFont, Blue, posLeft, posTop)
        Blue.Dispose()
        posTop += 30

        'company name
        printVars.cellHeight = e.Graphics.MeasureString(tempStrings(0), printVars.printFont, e.MarginBounds.Width).Height + 7
        ' cellHeight is the measured height of the company line plus 7. It is used for every row
        ' of the grid, so long values in other cells get cut off with an ellipsis rather than
        ' growing their row.
        Dim cellFont As New Font(printVars.printFont, FontStyle.Regular)
        Dim cellFormat As New StringFormat
        cellFormat.Alignment = StringAlignment.Near
        cellFormat.LineAlignment = StringAlignment.Center
        cellFormat.Trimming = StringTrimming.EllipsisWord
        ' Each cell is an outlined rectangle with its text inset 2 units from the left and 3 from
        ' the top. The text box is 6 units shorter than the cell so the text stays inside the
        ' border, and the vertical centring in cellFormat applies inside that box.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(0), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight - 6), cellFormat)
        posTop += printVars.cellHeight

        'customer
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(1), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight - 6), cellFormat)
        posTop += printVars.cellHeight

        'test date and operator
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(2), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)

        ' The right-hand cell starts at the middle of the printable width, so both halves share
        ' the border at halfWidth.
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + halfWidth, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(3), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + halfWidth + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)
        posTop += printVars.cellHeight

        'fiber type and cable type
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(5), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + halfWidth, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(7), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + halfWidth + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)
        posTop += printVars.cellHeight

        'cable id and location from
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(8), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + halfWidth, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(9), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + halfWidth + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)
        posTop += printVars.cellHeight

        'fiber id and location to
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(10), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)

        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left + halfWidth, posTop, halfWidth, printVars.cellHeight))
        e.Graphics.DrawString(tempStrings(11), cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + halfWidth + 2, posTop + 3, halfWidth, printVars.cellHeight - 6), cellFormat)
        posTop += printVars.cellHeight

        'notes
        e.Graphics.DrawRectangle(Pens.Black, New Rectangle(e.MarginBounds.Left, posTop, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight * 4))
        ' The notes box is four rows tall and, unlike the grid cells, is drawn without cellFormat,
        ' so the notes wrap from the top-left instead of being trimmed on a single centred line.
        e.Graphics.DrawString(tempNotes, cellFont, Brushes.Black, New RectangleF(e.MarginBounds.Left + 2, posTop + 3, e.MarginBounds.Right - e.MarginBounds.Left, printVars.cellHeight * 4))
        posTop += printVars.cellHeight * 4
        cellFont.Dispose()

        posTop += 30

        ' Leaves the cursor 30 units below the notes box and marks the header as printed, so the
        ' caller starts the page body from here.
        printVars.cursor.Y = posTop
        printVars.printed.header = True

    End Sub

    ''' <summary>
    ''' Reads an LTS file from the serial receive buffer and writes it into the current file
    ''' directory. The buffer is expected to hold, in order: one byte for the name field length, the
    ''' name field (which may end early at a zero byte), a 4-byte big-endian file length, and then
    ''' the file content.
    ''' </summary>
    Public Sub Download5000ALTSFile()

        ' The status tooltip is updated through Invoke, and it is hidden again through Invoke once
        ' the bytes are in.
        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), {"Downloading LTS file", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000})

        Dim baseDirectory As String = My.Settings.FileDirectory

        ' The first byte gives the size of the name field. That byte is then removed so the name
        ' starts at index 0.
        Dim fileNameLength As Integer = SerialPortData.Read(0)
        SerialPortData.Remove(0, 0)

        Dim fileNameBytes(1) As Byte
        Array.Resize(fileNameBytes, fileNameLength)

        ' Waits until the whole name field and the 4 length bytes after it have arrived, pulling
        ' in new serial data and keeping the UI responsive on each pass.
        Do Until (SerialPortData.GetWriteIndex >= fileNameLength + 4)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        Dim tempByte As Byte
        Dim tempIndex As Integer
        ' Copies the name up to the first zero byte. When the loop stops early, tempIndex holds
        ' the real name length. For example, a field of 8 bytes holding "TRACE1" then two zeros
        ' stops at tempIndex 6. If there is no zero byte, the loop runs to the end and tempIndex
        ' equals the field size.
        For tempIndex = 0 To fileNameLength - 1
            tempByte = SerialPortData.Read(tempIndex)

            If tempByte = 0 Then
                Exit For
            Else
                fileNameBytes(tempIndex) = tempByte
            End If
        Next

        ' Drops the name field from the front of the buffer so the length bytes are read from
        ' index 0 next. The full declared field is dropped, not just the used part.
        SerialPortData.Remove(0, fileNameLength - 1)
        fileNameLength = tempIndex

        Dim fileLength As Integer
        ' Builds the file length from four bytes, most significant first. For example, 00 00 01 2C
        ' gives 300.
        fileLength = SerialPortData.Read(0)
        fileLength = fileLength << 8 Or SerialPortData.Read(1)
        fileLength = fileLength << 8 Or SerialPortData.Read(2)
        fileLength = fileLength << 8 Or SerialPortData.Read(3)
        SerialPortData.Remove(0, 3)

        Dim fileBytes(1) As Byte
        Array.Resize(fileBytes, fileLength)

        ' Waits until the buffer holds at least fileLength bytes after the header, then copies
        ' exactly that many.
        Do Until (SerialPortData.GetWriteIndex >= fileLength)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        For tempIndex = 0 To fileLength - 1
            fileBytes(tempIndex) = SerialPortData.Read(tempIndex)
        Next

        SerialPortData.Remove(0, fileLength - 1)

        ' Trims the name buffer to the length found above, so trailing zeros do not end up in the
        ' file name.
        Array.Resize(fileNameBytes, fileNameLength)

        Dim fileName As String = System.Text.Encoding.ASCII.GetString(fileNameBytes)

        Dim filePath As String = baseDirectory & "\" & fileName & ".lts"

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        ' The name comes from the device, so it is checked against the base directory before
        ' anything is written. A name such as "..\x" would resolve outside the directory and is
        ' rejected.
        If Not PathInsideFolder(baseDirectory, filePath) Then
            MessageBox.Show("Invalid file name: " & fileName, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' A failed write is shown to the user and the method simply ends. The file list is not
        ' updated here.
        Try
            File.WriteAllBytes(filePath, fileBytes)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Reads a scope screen from the buffer in the same framed layout as the LTS download, then
    ''' turns the raw bytes into a 240x200 bitmap and saves it as a .bmp file.
    ''' </summary>
    Public Sub Download5100SCPFile()

        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), {"Downloading Scope file", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000})

        Dim baseDirectory As String = My.Settings.FileDirectory

        Dim fileNameLength As Integer = SerialPortData.Read(0)
        SerialPortData.Remove(0, 0)

        Dim fileNameBytes(1) As Byte
        Array.Resize(fileNameBytes, fileNameLength)

        Do Until (SerialPortData.GetWriteIndex >= fileNameLength + 4)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        Dim tempByte As Byte
        Dim tempIndex As Integer
        For tempIndex = 0 To fileNameLength - 1
            tempByte = SerialPortData.Read(tempIndex)

            If tempByte = 0 Then
                Exit For
            Else
                fileNameBytes(tempIndex) = tempByte
            End If
        Next

        SerialPortData.Remove(0, fileNameLength - 1)
        fileNameLength = tempIndex

        Dim fileLength As Integer
        fileLength = SerialPortData.Read(0)
        fileLength = fileLength << 8 Or SerialPortData.Read(1)
        fileLength = fileLength << 8 Or SerialPortData.Read(2)
        fileLength = fileLength << 8 Or SerialPortData.Read(3)
        SerialPortData.Remove(0, 3)

        Dim fileBytes(1) As Byte
        Array.Resize(fileBytes, fileLength)

        Do Until (SerialPortData.GetWriteIndex >= fileLength)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        For tempIndex = 0 To fileLength - 1
            fileBytes(tempIndex) = SerialPortData.Read(tempIndex)
        Next

        SerialPortData.Remove(0, fileLength - 1)

        Array.Resize(fileNameBytes, fileNameLength)

        Dim fileName As String = System.Text.Encoding.ASCII.GetString(fileNameBytes)

        Dim filePath As String = baseDirectory & "\" & fileName & ".bmp"

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        If Not PathInsideFolder(baseDirectory, filePath) Then
            MessageBox.Show("Invalid file name: " & fileName, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim scopeImage As Bitmap
        ' The image size is fixed at 240x200, so a full screen is 240*200*3 = 144000 bytes.
        scopeImage = New Bitmap(240, 200, Imaging.PixelFormat.Format24bppRgb)

        ' Each pass uses three bytes in R, G, B order for one pixel. The two manual increments
        ' plus the loop's own step move tempIndex forward by 3. For example, at tempIndex 723 the
        ' pixel number is 241, which gives y = 1 and x = 1.
        For tempIndex = 0 To fileLength - 1
            Dim y As Integer = Math.Floor(tempIndex / 3 / 240)
            Dim x As Integer = (tempIndex / 3) - (y * 240)
            Dim R As Integer = fileBytes(tempIndex)
            tempIndex += 1
            Dim G As Integer = fileBytes(tempIndex)
            tempIndex += 1
            Dim B As Integer = fileBytes(tempIndex)

            ' Every pixel is drawn fully opaque.
            scopeImage.SetPixel(x, y, Color.FromArgb(&HFF, R, G, B))
        Next

        Try
            scopeImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Bmp) 'save the image as bmp
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The bitmap is disposed whether or not the save succeeded.
        scopeImage.Dispose()

    End Sub

    ''' <summary>
    ''' Receives a project name and makes it the active project. The buffer holds one length byte
    ''' and then the name field; no file content follows.
    ''' </summary>
    Public Sub Download7000APJTFile()
        Dim baseDirectory As String = My.Settings.FileDirectory

        Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), {"Starting project download", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30})

        Dim nameLength As Integer = SerialPortData.Read(0)
        SerialPortData.Remove(0, 0)

        Dim nameBytes(1) As Byte
        Array.Resize(nameBytes, nameLength)

        ' Only the name field is waited for, since this frame has no length bytes after it.
        Do Until (SerialPortData.GetWriteIndex >= nameLength)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        Dim tempByte As Byte
        Dim tempIndex As Integer
        For tempIndex = 0 To nameLength - 1
            tempByte = SerialPortData.Read(tempIndex)

            If tempByte = 0 Then
                Exit For
            Else
                nameBytes(tempIndex) = tempByte
            End If
        Next

        SerialPortData.Remove(0, nameLength - 1)
        nameLength = tempIndex

        Array.Resize(nameBytes, nameLength)

        Dim projectName As String = System.Text.Encoding.ASCII.GetString(nameBytes)

        ' The trailing separator makes the project folder path a directory path. It also lets the
        ' containment check compare it against the base directory with its own separator added.
        Dim ProjectDirectory As String = baseDirectory & "\" & projectName & "\"

        If Not PathInsideFolder(baseDirectory, ProjectDirectory) Then
            MessageBox.Show("Invalid project name: " & projectName, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' CreateDirectory does nothing if the folder already exists, so downloading an existing
        ' project simply switches to it.
        System.IO.Directory.CreateDirectory(ProjectDirectory)
        ' Later downloads build their paths from this setting, so any files that follow are saved
        ' inside the new project folder.
        My.Settings.FileDirectory = ProjectDirectory

        ' Both lists are refreshed after the setting changes so they show the new project's
        ' contents.
        ProjectList_Refresh()
        FileList_Refresh()

    End Sub

    ''' <summary>
    ''' Receives an SOR trace in the same framed layout as the LTS download and saves it with a .sor
    ''' extension. If the save succeeds, the new file is added to the file list.
    ''' </summary>
    Public Sub Download7000ASORFile()
        Invoke(New UpdateConnectionToolTip_Delegate2(AddressOf UpdateConnectionToolTip2), {"Downloading trace", TSB_ConnectionStatus.Bounds.X, TSB_ConnectionStatus.Bounds.Y + 30, 60000})

        Dim baseDirectory As String = My.Settings.FileDirectory

        Dim fileNameLength As Integer = SerialPortData.Read(0)
        SerialPortData.Remove(0, 0)

        Dim fileNameBytes(1) As Byte
        Array.Resize(fileNameBytes, fileNameLength)

        Do Until (SerialPortData.GetWriteIndex >= fileNameLength + 4)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        Dim tempByte As Byte
        Dim tempIndex As Integer
        For tempIndex = 0 To fileNameLength - 1
            tempByte = SerialPortData.Read(tempIndex)

            If tempByte = 0 Then
                Exit For
            Else
                fileNameBytes(tempIndex) = tempByte
            End If
        Next

        SerialPortData.Remove(0, fileNameLength - 1)
        fileNameLength = tempIndex

        Dim fileLength As Integer
        fileLength = SerialPortData.Read(0)
        fileLength = fileLength << 8 Or SerialPortData.Read(1)
        fileLength = fileLength << 8 Or SerialPortData.Read(2)
        fileLength = fileLength << 8 Or SerialPortData.Read(3)
        ' The stated length is reduced by 41 before sizing the buffer and waiting, so only that
        ' many content bytes are copied and written.
        fileLength = fileLength - 41
        SerialPortData.Remove(0, 3)

        Dim fileBytes(1) As Byte
        Array.Resize(fileBytes, fileLength)

        Do Until (SerialPortData.GetWriteIndex >= fileLength)
            GetNewBytes(False)
            My.Application.DoEvents()
        Loop

        For tempIndex = 0 To fileLength - 1
            fileBytes(tempIndex) = SerialPortData.Read(tempIndex)
        Next

        SerialPortData.Remove(0, fileLength - 1)

        Array.Resize(fileNameBytes, fileNameLength)

        Dim fileName As String = System.Text.Encoding.ASCII.GetString(fileNameBytes)

        Dim filePath As String = baseDirectory & "\" & fileName & ".sor"

        Invoke(New HideConnectionToolTip_Delegate(AddressOf HideConnectionToolTip))

        If Not PathInsideFolder(baseDirectory, filePath) Then
            MessageBox.Show("Invalid file name: " & fileName, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            IO.File.WriteAllBytes(filePath, fileBytes)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Exiting here keeps a file that failed to write out of the file list.
            Exit Sub
        End Try

        FileList_AddNewEntry(filePath)

    End Sub

    ''' <summary>
    ''' Returns True only when candidatePath, once made absolute and normalised, lies inside
    ''' baseDirectory. Any exception during the check, such as one for illegal path characters,
    ''' returns False.
    ''' </summary>
    Private Function PathInsideFolder(baseDirectory As String, candidatePath As String) As Boolean
        Try
            ' GetFullPath resolves relative parts such as "..", so the comparison is made on real
            ' locations rather than on the raw text.
            Dim basePath As String = Path.GetFullPath(baseDirectory & "\")
            ' A trailing separator is ensured on the base path so that a folder such as C:\Data
            ' does not match a sibling folder such as C:\Data2.
            If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                basePath &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(candidatePath)
            ' The prefix test ignores case, in line with how Windows treats paths. The base folder
            ' itself, given with its trailing separator, also passes.
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
