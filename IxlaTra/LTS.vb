''' <summary>
''' Reads and rewrites a binary measurement file. The file holds an instrument data block, which may
''' be followed by two marker-wrapped image blocks and a marker-wrapped text header block, and the
''' class mirrors the file's contents into the main form when the instance is active. loadFile
''' checks the signature, splits the file with byteArrayExtract, then decodes the four measurement
''' records, the images and the header in turn. Attaching or removing an image, or changing the
''' header, updates the in-memory blocks. saveFile writes the blocks back in a fixed order, and
''' reloadFile follows that with loadFile so the form is refreshed from disk. Every form access is
''' skipped when activeFile is False.
''' </summary>
Public Class LTS

    ''' <summary>
    ''' Text fields written to and read from the header block as thirteen zero-terminated ASCII
    ''' strings, in the order buildHeaderDataBlock uses.
    ''' </summary>
    Structure LTS_Header
        Dim Customer As String
        Dim _Operator As String
        Dim Company As String
        Dim TestDate As String
        Dim CableID As String
        Dim FiberID As String
        Dim CableType As String
        Dim FiberType As String
        Dim LocationTo As String
        Dim LocationFrom As String
        Dim Notes As String

        Dim Image1Label As String
        Dim Image2Label As String
    End Structure

    ''' <summary>
    ''' One measurement slot. The first five fields come from the instrument records; the last four
    ''' are filled only when the file has the budget table section.
    ''' </summary>
    Structure LTS_Row
        Dim wavelength As UInt16
        Dim value As Double
        Dim relative As Double
        Dim reference As Double
        Dim flag As Byte

        Dim pass As Boolean
        Dim loss As Single
        Dim budget As Single
        Dim margin As Single
    End Structure

    'Variables
    Public activeFile As Boolean
    ''' <summary>
    ''' Set to a path only by loadFile and reset by unloadFile. saveFile does nothing while it is
    ''' Nothing.
    ''' </summary>
    Public LoadedFilePath As String = Nothing
    Public HeaderInfo As LTS_Header
    ''' <summary>
    ''' Four slots, indices 0 to 3, matching the four fixed-size records read from the instrument
    ''' data.
    ''' </summary>
    Public measurements(3) As LTS_Row
    ''' <summary>
    ''' Stays &amp;HFF when no table section is found, and that value selects the plain column
    ''' layout.
    ''' </summary>
    Public testStandard As Byte

    'Instument Data
    Private fileData_Instrument As Byte()

    'Images
    Private fileData_Image1 As Byte()
    ''' <summary>
    ''' Each image block holds its 10-byte start marker, the image bytes and, once loaded or
    ''' attached, its 10-byte end marker, so saveFile can write it unchanged.
    ''' </summary>
    Private fileData_Image2 As Byte()

    'Header
    Private fileData_Header As Byte()

    ''' <summary>
    ''' Creates an inactive instance, which never touches the form.
    ''' </summary>
    Sub New()
        activeFile = False
        clearAll()
    End Sub

    ''' <summary>
    ''' With True the instance drives the main form's LTS controls. clearAll runs after the flag is
    ''' set, so the form is reset too.
    ''' </summary>
    Sub New(_activeFile As Boolean)
        activeFile = _activeFile
        clearAll()
    End Sub


    Private Sub clearGrid()
        If activeFile = True Then
            frmMain.LTS_DataGridView.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Fields are set to empty strings rather than left as Nothing, because buildHeaderDataBlock
    ''' passes each one to Encoding.ASCII.GetBytes, which rejects Nothing.
    ''' </summary>
    Private Sub clearHeader()
        HeaderInfo.Customer = ""
        HeaderInfo._Operator = ""
        HeaderInfo.Company = ""
        HeaderInfo.TestDate = ""
        HeaderInfo.CableID = ""
        HeaderInfo.FiberID = ""
        HeaderInfo.CableType = ""
        HeaderInfo.FiberType = ""
        HeaderInfo.LocationFrom = ""
        HeaderInfo.LocationTo = ""
        HeaderInfo.Notes = ""
        HeaderInfo.Image1Label = "Image 1"
        HeaderInfo.Image2Label = "Image 2"

        updateHeader_GUI()
    End Sub

    ''' <summary>
    ''' Image blocks are dropped here only for the active instance; loadFile resets them itself for
    ''' any instance.
    ''' </summary>
    Private Sub clearImages()
        If activeFile = True Then
            frmMain.PictureBox_LTS_Image1.Image = Nothing
            frmMain.PictureBox_LTS_Image2.Image = Nothing
            frmMain.Button_LTS_Image1_SelectClear.Text = "Set Image 1"
            frmMain.Button_LTS_Image2_SelectClear.Text = "Set Image 2"

            fileData_Image1 = Nothing
            fileData_Image2 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs the grid, header and image resets; clearHeader also pushes the emptied header to the
    ''' form.
    ''' </summary>
    Private Sub clearAll()
        clearGrid()
        clearHeader()
        clearImages()
    End Sub

    Private Sub updateHeader_GUI()
        If activeFile = True Then
            frmMain.TextBox_LTS_Customer.Text = HeaderInfo.Customer
            frmMain.TextBox_LTS_Operator.Text = HeaderInfo._Operator
            frmMain.TextBox_LTS_Company.Text = HeaderInfo.Company
            frmMain.TextBox_LTS_Date.Text = HeaderInfo.TestDate
            frmMain.TextBox_LTS_CableID.Text = HeaderInfo.CableID
            frmMain.TextBox_LTS_FiberID.Text = HeaderInfo.FiberID
            frmMain.TextBox_LTS_CableType.Text = HeaderInfo.CableType
            frmMain.TextBox_LTS_FiberType.Text = HeaderInfo.FiberType
            frmMain.TextBox_LTS_LocationTo.Text = HeaderInfo.LocationTo
            frmMain.TextBox_LTS_LocationFrom.Text = HeaderInfo.LocationFrom
            frmMain.TextBox_LTS_Notes.Text = HeaderInfo.Notes
            frmMain.TextBox_LTS_Image1_Label.Text = HeaderInfo.Image1Label
            frmMain.TextBox_LTS_Image2_Label.Text = HeaderInfo.Image2Label
        End If
    End Sub

    ''' <summary>
    ''' Copies every header field from another instance and rebuilds this instance's header block.
    ''' Nothing reaches disk until saveFile runs, and f is only read.
    ''' </summary>
    Public Sub updateHeader(ByRef f As LTS)
        HeaderInfo.Customer = f.HeaderInfo.Customer
        HeaderInfo._Operator = f.HeaderInfo._Operator
        HeaderInfo.Company = f.HeaderInfo.Company
        HeaderInfo.TestDate = f.HeaderInfo.TestDate
        HeaderInfo.CableID = f.HeaderInfo.CableID
        HeaderInfo.FiberID = f.HeaderInfo.FiberID
        HeaderInfo.CableType = f.HeaderInfo.CableType
        HeaderInfo.FiberType = f.HeaderInfo.FiberType
        HeaderInfo.LocationTo = f.HeaderInfo.LocationTo
        HeaderInfo.LocationFrom = f.HeaderInfo.LocationFrom
        HeaderInfo.Notes = f.HeaderInfo.Notes
        HeaderInfo.Image1Label = f.HeaderInfo.Image1Label
        HeaderInfo.Image2Label = f.HeaderInfo.Image2Label

        buildHeaderDataBlock()
    End Sub


    ''' <summary>
    ''' Reads the header from the form when active. The header block is rebuilt either way, so an
    ''' inactive instance re-encodes its current HeaderInfo.
    ''' </summary>
    Public Sub updateHeader()
        If activeFile = True Then
            HeaderInfo.Customer = frmMain.TextBox_LTS_Customer.Text
            HeaderInfo._Operator = frmMain.TextBox_LTS_Operator.Text
            HeaderInfo.Company = frmMain.TextBox_LTS_Company.Text
            HeaderInfo.TestDate = frmMain.TextBox_LTS_Date.Text
            HeaderInfo.CableID = frmMain.TextBox_LTS_CableID.Text
            HeaderInfo.FiberID = frmMain.TextBox_LTS_FiberID.Text
            HeaderInfo.CableType = frmMain.TextBox_LTS_CableType.Text
            HeaderInfo.FiberType = frmMain.TextBox_LTS_FiberType.Text
            HeaderInfo.LocationTo = frmMain.TextBox_LTS_LocationTo.Text
            HeaderInfo.LocationFrom = frmMain.TextBox_LTS_LocationFrom.Text
            HeaderInfo.Notes = frmMain.TextBox_LTS_Notes.Text

            HeaderInfo.Image1Label = frmMain.TextBox_LTS_Image1_Label.Text
            HeaderInfo.Image2Label = frmMain.TextBox_LTS_Image2_Label.Text
        End If

        buildHeaderDataBlock()
    End Sub
    ''' <summary>
    ''' Builds the header block: the 10-byte start marker, each of the thirteen fields as ASCII
    ''' followed by a 0 byte, then the 10-byte end marker. loadFile_HeaderData splits on those 0
    ''' bytes and requires exactly thirteen pieces, so adding a field means changing both methods
    ''' and the count check. Characters outside ASCII become '?'. Example: Customer "AB" with every
    ''' other field empty gives 10 + 2 + 1 + 12 + 10 = 35 bytes.
    ''' </summary>
    Private Sub buildHeaderDataBlock()
        fileData_Header = New Byte() {72, 69, 65, 68, 11, 13, 17, 19, 23, 29}                                   'HEAD
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.Customer)).ToArray     'Customer
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo._Operator)).ToArray    'Operator
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.Company)).ToArray      'Company
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.TestDate)).ToArray     'Test Date
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.CableID)).ToArray      'Cable ID
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.FiberID)).ToArray      'Fiber ID
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.CableType)).ToArray   'Cable Type
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.FiberType)).ToArray   'Fiber Type
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.LocationTo)).ToArray  'LocationTo
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.LocationFrom)).ToArray 'LocationFrom
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.Notes)).ToArray        'Notes
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.Image1Label)).ToArray  'Image 1 Label
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(Text.Encoding.ASCII.GetBytes(HeaderInfo.Image2Label)).ToArray  'Image 2 Label
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray                                        '0
        fileData_Header = fileData_Header.Concat(New Byte() {69, 78, 68, 95, 72, 69, 65, 68, 23, 29}).ToArray    'END_HEAD

    End Sub

    ''' <summary>
    ''' Locks every LTS editing control on the form. enableControls lists the same controls, so a
    ''' control added to one list belongs in the other.
    ''' </summary>
    Public Sub disableControls()
        If activeFile = True Then
            frmMain.LTS_DataGridView.Enabled = False
            frmMain.Button_LTS_Image1_SelectClear.Enabled = False
            frmMain.Button_LTS_Image2_SelectClear.Enabled = False
            frmMain.TextBox_LTS_Image1_Label.Enabled = False
            frmMain.TextBox_LTS_Image2_Label.Enabled = False
            frmMain.TextBox_LTS_Customer.Enabled = False
            frmMain.TextBox_LTS_Operator.Enabled = False
            frmMain.TextBox_LTS_Company.Enabled = False
            frmMain.TextBox_LTS_Date.Enabled = False
            frmMain.TextBox_LTS_CableID.Enabled = False
            frmMain.TextBox_LTS_FiberID.Enabled = False
            frmMain.TextBox_LTS_CableType.Enabled = False
            frmMain.TextBox_LTS_FiberType.Enabled = False
            frmMain.TextBox_LTS_LocationTo.Enabled = False
            frmMain.TextBox_LTS_LocationFrom.Enabled = False
            frmMain.TextBox_LTS_Notes.Enabled = False
            frmMain.Button_LTS_ApplyHeaderToFile.Enabled = False
            frmMain.Button_LTS_ApplyHeaderToAllFiles.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' loadFile calls this last, so the controls become usable only after a file has loaded.
    ''' </summary>
    Public Sub enableControls()
        If activeFile = True Then
            frmMain.LTS_DataGridView.Enabled = True
            frmMain.Button_LTS_Image1_SelectClear.Enabled = True
            frmMain.Button_LTS_Image2_SelectClear.Enabled = True
            frmMain.TextBox_LTS_Image1_Label.Enabled = True
            frmMain.TextBox_LTS_Image2_Label.Enabled = True
            frmMain.TextBox_LTS_Customer.Enabled = True
            frmMain.TextBox_LTS_Operator.Enabled = True
            frmMain.TextBox_LTS_Company.Enabled = True
            frmMain.TextBox_LTS_Date.Enabled = True
            frmMain.TextBox_LTS_CableID.Enabled = True
            frmMain.TextBox_LTS_FiberID.Enabled = True
            frmMain.TextBox_LTS_CableType.Enabled = True
            frmMain.TextBox_LTS_FiberType.Enabled = True
            frmMain.TextBox_LTS_LocationTo.Enabled = True
            frmMain.TextBox_LTS_LocationFrom.Enabled = True
            frmMain.TextBox_LTS_Notes.Enabled = True
            frmMain.Button_LTS_ApplyHeaderToFile.Enabled = True
            frmMain.Button_LTS_ApplyHeaderToAllFiles.Enabled = True
        End If
    End Sub

    Public Sub selectTableFormat()

    End Sub

    ''' <summary>
    ''' Loads the picture, converts it to bytes with ImageConverter and wraps it between the image 1
    ''' start and end markers. Disposing the Image releases the lock Image.FromFile holds on the
    ''' source file. reloadFile then writes the change to disk and reloads, which refreshes the
    ''' form. Errors opening the picture propagate; otherwise it returns True.
    ''' </summary>
    Public Function attachImage1(path As String) As Boolean
        Dim img As Image = Image.FromFile(path)

        Dim converter As New ImageConverter()
        Dim imageBytes As Byte() = converter.ConvertTo(img, GetType(Byte()))
        img.Dispose()
        fileData_Image1 = New Byte() {66, 77, 80, 49, 11, 13, 17, 19, 23, 29}                                   'BMP1
        fileData_Image1 = fileData_Image1.Concat(imageBytes).ToArray()                                          'bytearray
        fileData_Image1 = fileData_Image1.Concat(New Byte() {69, 78, 68, 95, 66, 77, 80, 49, 23, 29}).ToArray   'END_BMP1

        reloadFile()

        Return True
    End Function

    ''' <summary>
    ''' Same steps as attachImage1, but with the image 2 markers, so the block lands in the second
    ''' image slot on save.
    ''' </summary>
    Public Function attachImage2(path As String) As Boolean
        Dim img As Image = Image.FromFile(path)

        Dim converter As New ImageConverter()
        Dim imageBytes As Byte() = converter.ConvertTo(img, GetType(Byte()))
        img.Dispose()
        fileData_Image2 = New Byte() {66, 77, 80, 50, 11, 13, 17, 19, 23, 29}                                   'BMP2
        fileData_Image2 = fileData_Image2.Concat(imageBytes).ToArray()                                          'bytearray
        fileData_Image2 = fileData_Image2.Concat(New Byte() {69, 78, 68, 95, 66, 77, 80, 50, 23, 29}).ToArray   'END_BMP2

        reloadFile()

        Return True
    End Function

    ''' <summary>
    ''' Dropping the block and reloading removes the image from the file on disk, not only from the
    ''' form.
    ''' </summary>
    Public Sub removeImage1()
        fileData_Image1 = Nothing
        reloadFile()
    End Sub

    ''' <summary>
    ''' Mirrors removeImage1 for the second image block.
    ''' </summary>
    Public Sub removeImage2()
        fileData_Image2 = Nothing
        reloadFile()
    End Sub

    ''' <summary>
    ''' Copies into result the bytes from the first occurrence of startMarker up to, but not
    ''' including, the first occurrence of endMarker found at or after it. The start marker itself
    ''' is kept, which is why getImage1, getImage2 and loadFile_HeaderData skip 10 bytes. An empty
    ''' startMarker starts the copy at index 0. If either marker is missing, it returns False and
    ''' leaves result untouched. Example: {5,1,2,3,9,7} with start {1,2} and end {9} gives
    ''' startIndex 1, endIndex 4 and result {1,2,3}.
    ''' </summary>
    Private Function byteArrayExtract(ByRef startMarker As Byte(), ByRef endMarker As Byte(), ByRef bytesToSearch As Byte(), ByRef result As Byte()) As Boolean
        Dim startIndex As Integer = -1
        Dim endIndex As Integer = -1

        If (startMarker.Length > 0) Then
            ' The upper bound stops at the last position where the whole marker still fits. A
            ' buffer shorter than the marker skips the loop, leaving startIndex at -1.
            For i As Integer = 0 To bytesToSearch.Length - startMarker.Length
                Dim startMatch As Boolean = True
                For j As Integer = 0 To startMarker.Length - 1
                    If bytesToSearch(i + j) <> startMarker(j) Then
                        startMatch = False
                        Exit For
                    End If
                Next
                If (startMatch = True) Then
                    startIndex = i
                    Exit For
                End If
            Next
        Else
            startIndex = 0
        End If

        If startIndex = -1 Then Return False        'if start marker is not found return false

        ' loadFile always passes a non-empty end marker, so every one of its calls takes this
        ' branch.
        If endMarker.Length > 0 Then
            For i As Integer = startIndex To bytesToSearch.Length - endMarker.Length
                Dim endMatch As Boolean = True
                For j As Integer = 0 To endMarker.Length - 1
                    If bytesToSearch(i + j) <> endMarker(j) Then
                        endMatch = False
                        Exit For
                    End If
                Next
                If (endMatch = True) Then
                    endIndex = i
                    Exit For
                End If
            Next
        Else
            endIndex = bytesToSearch.Length - 1
        End If

        If startIndex < 0 Or endIndex < 0 Then Return False

        ' Take(endIndex - startIndex) leaves out the end marker, while the start marker bytes at
        ' startIndex are included.
        result = bytesToSearch.Skip(startIndex).Take(endIndex - startIndex).ToArray
        Return True
    End Function

    ''' <summary>
    ''' Takes the form's current header values and writes them to the file. With activeFile False it
    ''' re-encodes the stored header instead.
    ''' </summary>
    Public Sub saveHeader()
        updateHeader()
        saveFile()
    End Sub

    ''' <summary>
    ''' Writes the blocks as instrument data, image 1, image 2, header. loadFile depends on this
    ''' order to find where the instrument data ends. Does nothing when no file is loaded. A write
    ''' error is reported to the user.
    ''' </summary>
    Public Sub saveFile()
        If LoadedFilePath IsNot Nothing Then
            Dim newFileData As Byte() = New Byte() {}

            ' LoadedFilePath gets a path only in loadFile, which also sets fileData_Instrument to
            ' the file's bytes, so the instrument block is present here.
            Array.Resize(newFileData, fileData_Instrument.Length)
            Array.Copy(fileData_Instrument, newFileData, fileData_Instrument.Length)

            ' A missing image block is left out, so a removed image leaves nothing in the file.
            If fileData_Image1 IsNot Nothing Then
                newFileData = newFileData.Concat(fileData_Image1).ToArray()
            End If

            If fileData_Image2 IsNot Nothing Then
                newFileData = newFileData.Concat(fileData_Image2).ToArray()
            End If

            If fileData_Header IsNot Nothing Then
                newFileData = newFileData.Concat(fileData_Header).ToArray()
            End If

            Try
                System.IO.File.WriteAllBytes(LoadedFilePath, newFileData)
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Decodes four 7-byte records starting at offset 50. Each holds a big-endian unsigned
    ''' wavelength, a big-endian signed value and reference in hundredths, and a flag byte. A
    ''' wavelength of 0 or &amp;HFFFF marks an empty slot: its fields are zeroed and no grid row is
    ''' added. Ten bytes after the last record, an optional table section introduced by the byte 160
    ''' may follow; it carries testStandard and four big-endian float budgets, from which loss,
    ''' margin and pass are derived.
    ''' </summary>
    Private Sub loadFile_InstrumentData()
        Dim start As Integer = 50

        For i As Integer = 0 To 3
            'Read Wavelength
            measurements(i).wavelength = fileData_Instrument(start)
            measurements(i).wavelength <<= 8
            measurements(i).wavelength = measurements(i).wavelength Or fileData_Instrument(start + 1)
            ' Example: bytes &H03 &H52 give wavelength 850, a filled slot; an empty slot still
            ' advances start by the full 7 bytes so the next record stays aligned.
            If measurements(i).wavelength = 0 Or measurements(i).wavelength = &HFFFF Then
                start += 7
                measurements(i).value = 0
                measurements(i).relative = 0
                measurements(i).reference = 0
                measurements(i).flag = 0
            Else
                start += 2

                'Read Value
                Dim value As Int16 = fileData_Instrument(start)
                ' The shift happens in Int16, so a high byte of &HFF makes the value negative.
                ' Bytes &HFF &H38 give -200, stored as -2.00.
                value <<= 8
                value = value Or fileData_Instrument(start + 1)

                measurements(i).value = value / 100
                start += 2

                'Read Reference
                Dim ref As Int16 = fileData_Instrument(start)
                ref <<= 8
                ref = ref Or fileData_Instrument(start + 1)

                measurements(i).reference = ref / 100
                start += 2

                'Read flag
                measurements(i).flag = fileData_Instrument(start)
                start += 1

                ' Example: value -2.00 dBm and reference -1.50 dBm give relative -0.50 dB.
                measurements(i).relative = measurements(i).value - measurements(i).reference

                If activeFile = True Then
                    frmMain.LTS_DataGridView.Rows.Add({measurements(i).wavelength.ToString, measurements(i).value.ToString + " dBm", measurements(i).relative.ToString("F3") + " dB", measurements(i).reference.ToString + " dBm", "", "", "", ""})
                End If
            End If
        Next

        ' Skips the ten bytes between the last record and the optional table marker.
        start += 10

        'tests if isTable
        testStandard = &HFF
        ' A read past the end of the instrument data throws and is swallowed here, so a file that
        ' ends before this section still loads, without budget data.
        Try
            If fileData_Instrument(start) = 160 Then
                Dim temperay As Byte() = New Byte(4 - 1) {}
                Dim rowIndex As Integer = 0
                start += 1
                testStandard = fileData_Instrument(start)
                start += 1

                For i As Integer = 0 To 3
                    ' The four bytes are reversed so BitConverter, which reads in the machine's
                    ' little-endian order, decodes the big-endian float stored in the file.
                    temperay(0) = fileData_Instrument(start + 3)
                    temperay(1) = fileData_Instrument(start + 2)
                    temperay(2) = fileData_Instrument(start + 1)
                    temperay(3) = fileData_Instrument(start + 0)

                    measurements(i).budget = BitConverter.ToSingle(temperay, 0)

                    ' Example: relative -0.50 gives loss 0.50; with budget 1.50 the margin is 1.00
                    ' and the slot passes. A margin of exactly 0 counts as a fail.
                    measurements(i).loss = -measurements(i).relative

                    measurements(i).margin = Math.Round(measurements(i).budget - measurements(i).loss, 2)

                    measurements(i).pass = False
                    If measurements(i).margin > 0 Then measurements(i).pass = True

                    start += 4


                    ' rowIndex advances only for non-empty slots. Empty slots added no grid row,
                    ' so this keeps rows and slots aligned.
                    If activeFile = True AndAlso measurements(i).wavelength <> 0 AndAlso measurements(i).wavelength <> &HFFFF Then
                        frmMain.LTS_DataGridView.Rows(rowIndex).Cells(4).Value = If(measurements(i).pass = True, "Pass", "Fail")
                        frmMain.LTS_DataGridView.Rows(rowIndex).Cells(5).Value = measurements(i).loss.ToString("f2")
                        frmMain.LTS_DataGridView.Rows(rowIndex).Cells(6).Value = measurements(i).budget.ToString("f2")
                        frmMain.LTS_DataGridView.Rows(rowIndex).Cells(7).Value = measurements(i).margin.ToString("f2")
                        rowIndex += 1
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        'Show Table?
        Try
            ' Following the Rows.Add order above, columns 1 to 3 hold value, relative and
            ' reference, and columns 4 to 7 hold pass, loss, budget and margin. Without a table
            ' section only the first group shows; with one, only the second. Column 0 is never
            ' changed.
            If activeFile = True Then
            If testStandard = &HFF Then
                frmMain.LTS_DataGridView.Columns.Item(1).Visible = True
                frmMain.LTS_DataGridView.Columns.Item(2).Visible = True
                frmMain.LTS_DataGridView.Columns.Item(3).Visible = True
                frmMain.LTS_DataGridView.Columns.Item(4).Visible = False
                frmMain.LTS_DataGridView.Columns.Item(5).Visible = False
                frmMain.LTS_DataGridView.Columns.Item(6).Visible = False
                frmMain.LTS_DataGridView.Columns.Item(7).Visible = False
            Else
                frmMain.LTS_DataGridView.Columns.Item(1).Visible = False
                frmMain.LTS_DataGridView.Columns.Item(2).Visible = False
                frmMain.LTS_DataGridView.Columns.Item(3).Visible = False
                frmMain.LTS_DataGridView.Columns.Item(4).Visible = True
                frmMain.LTS_DataGridView.Columns.Item(5).Visible = True
                frmMain.LTS_DataGridView.Columns.Item(6).Visible = True
                frmMain.LTS_DataGridView.Columns.Item(7).Visible = True
            End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Skips the 10-byte start marker and decodes the rest. The MemoryStream is left open because
    ''' Image.FromStream needs the stream for the image's lifetime. Returns Nothing when no image
    ''' block is held.
    ''' </summary>
    Public Function getImage1() As Image
        If fileData_Image1 Is Nothing Then Return Nothing

        Dim img As Image

        img = Image.FromStream(New System.IO.MemoryStream(fileData_Image1.Skip(10).Take(fileData_Image1.Length - 10).ToArray))

        Return img
    End Function

    ''' <summary>
    ''' Same as getImage1, for the second image block.
    ''' </summary>
    Public Function getImage2() As Image
        If fileData_Image2 Is Nothing Then Return Nothing

        Dim img As Image

        img = Image.FromStream(New System.IO.MemoryStream(fileData_Image2.Skip(10).Take(fileData_Image2.Length - 10).ToArray))

        Return img
    End Function

    ''' <summary>
    ''' Shows the image and switches the button to its clear text, then appends the end marker that
    ''' byteArrayExtract left off, so saveFile writes a complete block. getImage1 runs before the
    ''' append, so the decoded bytes hold only the image.
    ''' </summary>
    Private Sub loadFile_ImageData1()
        If fileData_Image1 Is Nothing Then
            If activeFile = True Then
                frmMain.PictureBox_LTS_Image1.Image = Nothing
            End If
            Return

        Else
            If activeFile = True Then
                frmMain.PictureBox_LTS_Image1.Image = getImage1()
                frmMain.Button_LTS_Image1_SelectClear.Text = "Clear Image 1"
            End If
        End If
        fileData_Image1 = fileData_Image1.Concat(New Byte() {69, 78, 68, 95, 66, 77, 80, 49, 23, 29}).ToArray   'END_BMP1
    End Sub

    ''' <summary>
    ''' Mirrors loadFile_ImageData1 for the second image block.
    ''' </summary>
    Private Sub loadFile_ImageData2()
        If fileData_Image2 Is Nothing Then
            If activeFile = True Then
                frmMain.PictureBox_LTS_Image2.Image = Nothing
            End If
            Return
        Else
            If activeFile = True Then
                frmMain.PictureBox_LTS_Image2.Image = getImage2()
                frmMain.Button_LTS_Image2_SelectClear.Text = "Clear Image 2"
            End If
        End If
        fileData_Image2 = fileData_Image2.Concat(New Byte() {69, 78, 68, 95, 66, 77, 80, 50, 23, 29}).ToArray   'END_BMP2
    End Sub

    ' 0 - Customer
    ' 1 - Operator
    ' 2 - Company
    ' 3 - Date
    ' 4 - Cable ID
    ' 5 - Fiber ID
    ' 6 - Cable Type
    ' 7 - Fiber Type
    ' 8 - Location TO
    ' 9 - Location FROM
    '10 - Notes
    '11 - Image 1 Label
    '12 - Image 2 Label
    Private Sub loadFile_HeaderData()
        ' Without a header block, the test date comes from the instrument data through getDate,
        ' and every other field keeps the empty value clearAll set.
        If fileData_Header Is Nothing Then
            HeaderInfo.TestDate = getDate(LoadedFilePath).ToString("MM/dd/yyyy")
            updateHeader_GUI()
            Return
        End If

        ' Drops the 10-byte start marker. The end marker was already excluded by extraction, so
        ' what remains is the thirteen 0-terminated fields.
        Dim fileData_HeaderTemp As Byte() = fileData_Header.Skip(10).Take(fileData_Header.Length - 10).ToArray

        Dim startIndex As Integer = 0
        Dim results(-1) As String
        Dim item(-1) As Byte
        ' Each 0 byte closes one field, and two 0 bytes in a row give an empty string. Example:
        ' bytes 65 66 0 0 give "AB" then "".
        For i As Integer = 0 To fileData_HeaderTemp.Length - 1
            If fileData_HeaderTemp(i) = 0 Then
                Array.Resize(results, results.Length + 1)
                item = fileData_HeaderTemp.Skip(startIndex).Take(i - startIndex).ToArray
                results(results.Length - 1) = System.Text.Encoding.ASCII.GetString(item)
                startIndex = i + 1
            End If
        Next

        ' Any other count, such as one caused by a field that contains a 0 character, rejects the
        ' whole block and falls back to the file's date.
        If results.Length <> 13 Then
            HeaderInfo.TestDate = getDate(LoadedFilePath).ToString("MM/dd/yyyy")
            updateHeader_GUI()
            Return
        End If

        HeaderInfo.Customer = results(0)
        HeaderInfo._Operator = results(1)
        HeaderInfo.Company = results(2)
        HeaderInfo.TestDate = results(3)
        HeaderInfo.CableID = results(4)
        HeaderInfo.FiberID = results(5)
        HeaderInfo.CableType = results(6)
        HeaderInfo.FiberType = results(7)
        HeaderInfo.LocationTo = results(8)
        HeaderInfo.LocationFrom = results(9)
        HeaderInfo.Notes = results(10)
        HeaderInfo.Image1Label = results(11)
        HeaderInfo.Image2Label = results(12)

        updateHeader_GUI()
        ' Re-appends the end marker that extraction left off, so saveFile writes the block back
        ' whole.
        fileData_Header = fileData_Header.Concat(New Byte() {69, 78, 68, 95, 72, 69, 65, 68, 23, 29}).ToArray   'END_HEAD
    End Sub

    ''' <summary>
    ''' Returns False without changing anything when the signature check fails; read errors
    ''' propagate. Order matters: clearAll first resets the form and header, then the blocks are
    ''' split out, then each is decoded.
    ''' </summary>
    Public Function loadFile(path As String) As Boolean
        If isLTSFile(path) = False Then Return False

        clearAll()
        LoadedFilePath = path

        Dim LTSData As Byte() = System.IO.File.ReadAllBytes(path)
        Dim startMarker As Byte()
        Dim endMarker As Byte()

        ' Defaulting to the whole file means a file with none of the three markers is treated as
        ' pure instrument data.
        fileData_Instrument = LTSData
        fileData_Image1 = Nothing
        fileData_Image2 = Nothing
        fileData_Header = Nothing

        startMarker = New Byte() {}
        endMarker = New Byte() {66, 77, 80, 49, 11, 13, 17, 19, 23, 29}
        ' The instrument block ends at whichever block comes first in the save order: image 1,
        ' else image 2, else header.
        If byteArrayExtract(startMarker, endMarker, LTSData, fileData_Instrument) = False Then

            startMarker = New Byte() {}
            endMarker = New Byte() {66, 77, 80, 50, 11, 13, 17, 19, 23, 29}
            If byteArrayExtract(startMarker, endMarker, LTSData, fileData_Instrument) = False Then

                startMarker = New Byte() {}
                endMarker = New Byte() {72, 69, 65, 68, 11, 13, 17, 19, 23, 29}
                byteArrayExtract(startMarker, endMarker, LTSData, fileData_Instrument)
            End If
        End If

        ' When a block's markers are absent, its field stays Nothing, as set above.
        startMarker = New Byte() {66, 77, 80, 49, 11, 13, 17, 19, 23, 29}
        endMarker = New Byte() {69, 78, 68, 95, 66, 77, 80, 49, 23, 29}
        byteArrayExtract(startMarker, endMarker, LTSData, fileData_Image1)

        startMarker = New Byte() {66, 77, 80, 50, 11, 13, 17, 19, 23, 29}
        endMarker = New Byte() {69, 78, 68, 95, 66, 77, 80, 50, 23, 29}
        byteArrayExtract(startMarker, endMarker, LTSData, fileData_Image2)

        startMarker = New Byte() {72, 69, 65, 68, 11, 13, 17, 19, 23, 29}
        endMarker = New Byte() {69, 78, 68, 95, 72, 69, 65, 68, 23, 29}
        byteArrayExtract(startMarker, endMarker, LTSData, fileData_Header)


        ' loadFile_InstrumentData fills grid rows that clearAll emptied. loadFile_HeaderData may
        ' call getDate with LoadedFilePath, so the path must be assigned first.
        loadFile_InstrumentData()
        loadFile_ImageData1()
        loadFile_ImageData2()
        loadFile_HeaderData()


        If activeFile = True Then
            frmMain.GroupBox_LTS_File.Text = "File - " + System.IO.Path.GetFileNameWithoutExtension(path)
        End If
        selectTableFormat()
        enableControls()
        Return True
    End Function

    ''' <summary>
    ''' Resets the form, header and images. With LoadedFilePath at Nothing, later saveFile calls do
    ''' nothing.
    ''' </summary>
    Public Sub unloadFile()
        clearAll()

        LoadedFilePath = Nothing

        If activeFile = True Then
            frmMain.GroupBox_LTS_File.Text = "File - [None]:"
        End If
    End Sub

    ''' <summary>
    ''' Writing first and reading back makes the disk file the source for the refreshed form.
    ''' loadFile reads LoadedFilePath, so a file must already be loaded.
    ''' </summary>
    Public Sub reloadFile()
        saveFile()
        loadFile(LoadedFilePath)
    End Sub

    ''' <summary>
    ''' Shared so a path can be tested without an instance; loadFile refuses any file that fails it.
    ''' </summary>
    Public Shared Function isLTSFile(path As String) As Boolean
        Dim LTSData As Byte() = System.IO.File.ReadAllBytes(path)

        ' Checks the fixed 10-byte signature at the start of the file. A file shorter than 10
        ' bytes is not an LTS file.
        If LTSData.Length < 10 Then Return False
        If LTSData(0) <> Asc("S") Then Return False             'S
        If LTSData(1) <> Asc("O") Then Return False             'O
        If LTSData(2) <> Asc("F") Then Return False             'F
        If LTSData(3) <> 0 Then Return False                    '0
        If LTSData(4) <> 0 Then Return False                    '0
        If LTSData(5) <> 1 Then Return False                    '1
        If LTSData(6) <> Asc("L") Then Return False             'L
        If LTSData(7) <> Asc("T") Then Return False             'T
        If LTSData(8) <> Asc("S") Then Return False             'S
        If LTSData(9) <> 0 Then Return False                    '0

        Return True
    End Function

    ''' <summary>
    ''' Reads big-endian month, day and year words from bytes 82 to 87. An impossible combination,
    ''' for example a month of 13, falls back to today's date at midnight. A file that can't be read
    ''' or is too short returns DateTime.Now, including the time.
    ''' </summary>
    Public Shared Function getDate(path As String) As DateTime
        Try

            Dim LTSData As Byte() = System.IO.File.ReadAllBytes(path)
            Dim month As UInt16 = LTSData(82)
            month <<= 8
            month = month Or LTSData(83)
            Dim day As UInt16 = LTSData(84)
            day <<= 8
            day = day Or LTSData(85)
            Dim year As UInt16 = LTSData(86)
            year <<= 8
            year = year Or LTSData(87)
            Dim dt As DateTime
            Try
                dt = New DateTime(year, month, day)
            Catch ex As Exception
                dt = New DateTime(Now.Year, Now.Month, Now.Day)
            End Try

            Return dt
        Catch ex As Exception
            Return DateTime.Now
        End Try
    End Function
End Class
