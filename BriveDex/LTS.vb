Imports System.Text

''' <summary>
''' Holds one loss-test file as four byte blocks: the instrument data, two optional image blocks and
''' an optional header block. Each optional block is framed by its own 10-byte start and end
''' markers.
''' </summary>
Public Class LTS

    ''' <summary>
    ''' One measurement slot. budget, loss, margin and pass are only set when the file carries a
    ''' test-standard block.
    ''' </summary>
    Public Structure LTS_Row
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


    Public Structure LTS_Header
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
    Public activeFile As Boolean ' If this flag is set, any changes made to this class instance will be reflected in the GUI
    Public LoadedFilePath As String = Nothing

    Public HeaderInfo As LTS_Header
    ''' <summary>
    ''' Four slots, indexes 0 to 3, matching the four instrument slots read from the file.
    ''' </summary>
    Public measurements(3) As LTS_Row

    ''' <summary>
    ''' &amp;HFF means the file has no test-standard block.
    ''' </summary>
    Public testStandard As Byte


    Private fileData_Instrument As Byte()
    Private fileData_Image1 As Byte()
    Private fileData_Image2 As Byte()
    Private fileData_Header As Byte()

    Public Sub New()
        activeFile = False
        Me.clearAll()
    End Sub

    Public Sub New(_activeFile As Boolean)
        activeFile = _activeFile
        Me.clearAll()
    End Sub

    Private Sub clearGrid()
        If activeFile = False Then
            Return
        End If
        frmMain.LTS_DataGridView.Rows.Clear()
    End Sub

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
    ''' Clears the stored image blocks only when activeFile is set. loadFile resets them to Nothing
    ''' itself, so loading does not depend on this.
    ''' </summary>
    Private Sub clearImages()
        If activeFile = False Then
            Return
        End If
        frmMain.PictureBox_LTS_Image1.Image = Nothing
        frmMain.PictureBox_LTS_Image2.Image = Nothing
        frmMain.Button_LTS_Image1_SelectClear.Text = "Set Image 1"
        frmMain.Button_LTS_Image2_SelectClear.Text = "Set Image 2"

        fileData_Image1 = Nothing
        fileData_Image2 = Nothing
    End Sub

    Private Sub clearAll()
        clearGrid()
        clearHeader()
        clearImages()
    End Sub

    Private Sub updateHeader_GUI()
        If activeFile = False Then
            Return
        End If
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
    End Sub

    ''' <summary>
    ''' Copies the header fields from another instance and rebuilds the header block. Nothing is
    ''' written to disk until saveFile.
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
    ''' When activeFile is False the form is not read, and the block is rebuilt from the current
    ''' HeaderInfo.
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
    ''' Fields go out in a fixed order, each ending in a NUL. loadFile_HeaderData reads them back by
    ''' position and requires exactly 13, so a field added or moved here must be matched there.
    ''' Encoding.ASCII turns characters outside ASCII into "?". Example: with all fields empty
    ''' except the default image labels, the block is 10 + 11 + 8 + 8 + 10 = 47 bytes.
    ''' </summary>
    Private Sub buildHeaderDataBlock()
        ' Build file header data
        ' Data format is <STARTMARKER><NULL TERMINATED STRINGS><ENDMARKER>
        fileData_Header = New Byte() {&H48, &H45, &H41, &H44, &HB, &HD, &H11, &H13, &H17, &H1D}

        ' Append Customer
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.Customer)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append Operator
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo._Operator)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append Company
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.Company)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append TestDate
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.TestDate)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append CableID
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.CableID)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append FiberID
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.FiberID)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append CableType
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.CableType)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append FiberType
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.FiberType)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append LocationTo
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.LocationTo)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append LocationFrom
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.LocationFrom)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append Notes
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.Notes)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append Image1 label
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.Image1Label)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Append Image2 label
        fileData_Header = fileData_Header.Concat(Encoding.ASCII.GetBytes(HeaderInfo.Image2Label)).ToArray()
        fileData_Header = fileData_Header.Concat(New Byte() {0}).ToArray()

        ' Off it with an end marker to this header block
        fileData_Header = fileData_Header.Concat(New Byte() {&H45, &H4E, &H44, &H5F, &H48, &H45, &H41, &H44, &H17, &H1D}).ToArray()
    End Sub

    Public Sub disableControls()
        If activeFile = False Then
            Return
        End If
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

    End Sub

    Public Sub enableControls()
        If activeFile = False Then
            Return
        End If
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
    End Sub

    Public Sub selectTableFormat()

    End Sub


    ''' <summary>
    ''' Wraps the picture bytes from ImageConverter in the image 1 start and end markers, replacing
    ''' any earlier image 1, and writes the file at once through reloadFile. A path that cannot be
    ''' read or decoded throws from Image.FromFile instead of returning False.
    ''' </summary>
    Public Function attachImage1(ByVal path As String) As Boolean
        Dim img As Image
        Dim imgBytes As Byte()
        Dim converter As ImageConverter = New ImageConverter()

        img = Image.FromFile(path)
        imgBytes = converter.ConvertTo(img, GetType(Byte()))
        img.Dispose()

        fileData_Image1 = New Byte() {&H42, &H4D, &H50, &H31, _
                                      &HB, &HD, &H11, &H13, _
                                      &H17, &H1D}
        fileData_Image1 = fileData_Image1.Concat(imgBytes).ToArray()
        fileData_Image1 = fileData_Image1.Concat(New Byte() {&H45, &H4E, &H44, &H5F, _
                                                             &H42, &H4D, &H50, &H31, _
                                                             &H17, &H1D}).ToArray


        reloadFile()
        Return True
    End Function

    Public Function attachImage2(ByVal path As String) As Boolean
        Dim img As Image
        Dim imgBytes As Byte()
        Dim converter As ImageConverter = New ImageConverter()

        img = Image.FromFile(path)
        imgBytes = converter.ConvertTo(img, GetType(Byte()))
        img.Dispose()

        fileData_Image2 = New Byte() {&H42, &H4D, &H50, &H32, _
                                      &HB, &HD, &H11, &H13, _
                                      &H17, &H1D}
        fileData_Image2 = fileData_Image2.Concat(imgBytes).ToArray()
        fileData_Image2 = fileData_Image2.Concat(New Byte() {&H45, &H4E, &H44, &H5F, _
                                                             &H42, &H4D, &H50, &H32, _
                                                             &H17, &H1D}).ToArray


        reloadFile()
        Return True
    End Function


    ''' <summary>
    ''' Writes the file at once through reloadFile, so the image block is gone from disk as well as
    ''' from memory.
    ''' </summary>
    Public Sub removeImage1()
        fileData_Image1 = Nothing
        reloadFile()
    End Sub

    Public Sub removeImage2()
        fileData_Image2 = Nothing
        reloadFile()
    End Sub

    ''' <summary>
    ''' Returns the bytes from the first start marker up to, but not including, the first end marker
    ''' found at or after it. The result keeps its 10-byte start marker and drops the end marker.
    ''' Example: a start marker at 100 and an end marker at 160 give 60 bytes, 100 to 159. An empty
    ''' start marker means the block begins at byte 0. If either marker is missing the function
    ''' returns False and leaves result untouched, and callers rely on that to keep a preset value.
    ''' </summary>
    Private Function byteArrayExtract(ByRef startMarker As Byte(), ByRef endMarker As Byte(), ByRef bytesToSearch As Byte(), ByRef result As Byte()) As Boolean
        Dim pStart As Integer = -1
        Dim pEnd As Integer = -1

        ' Find the first (and hopefully only) starting marker.
        If startMarker.Length > 0 Then
            ' Iterate through every sequential byte in the search array
            For c As Integer = 0 To (bytesToSearch.Length - startMarker.Length)
                ' Assume we've found the marker until we get checked. We found a starting marker
                Dim foundStart As Boolean = True

                ' Scan along the search array, starting from "c" until we encounter the end of our marker array
                For d As Integer = 0 To (startMarker.Length - 1)
                    ' Check to make sure that each byte along the search array matches the corresponding marker byte
                    ' If it doesn't jump out of the loop, we haven't found the start marker yet
                    If bytesToSearch(c + d) <> startMarker(d) Then
                        foundStart = False
                        Exit For
                    End If
                Next

                ' We made it all the way through both loops, and we found a starting marker in the search array
                If foundStart = True Then
                    ' Record where we found it
                    pStart = c
                    ' Drop out of our outer loop
                    Exit For
                End If
            Next
        Else
            ' If the marker is zero length, we aren't looking for a starting marker, the marker starts on character 0
            pStart = 0
        End If

        If pStart = -1 Then
            ' Got all the way through the loop, we never found the start marker
            ' We will never find a block in this data.
            Return False
        End If

        ' Now that we've found the start marker, get check to see if there is an end marker present.
        If endMarker.Length > 0 Then
            ' Iterate through every sequential byte in the search array
            For c As Integer = pStart To (bytesToSearch.Length - endMarker.Length)
                Dim foundEnd As Boolean = True
                For d As Integer = 0 To (endMarker.Length - 1)
                    If bytesToSearch(c + d) <> endMarker(d) Then
                        foundEnd = False
                        Exit For
                    End If
                Next
                If foundEnd = True Then
                    pEnd = c
                    Exit For
                End If
            Next
        Else
            ' No end marker is specified, so we will assume they want the rest of the file.
            pEnd = bytesToSearch.Length - 1
        End If

        If (pStart < 0) Or (pEnd < 0) Then
            Return False    ' Couldn't find both a start and end, not processing
        End If

        ' We have found the boundries, extract and return that content.
        result = bytesToSearch.Skip(pStart).Take(pEnd - pStart).ToArray

        Return True
    End Function

    Public Sub saveHeader()
        updateHeader()
        saveFile()
    End Sub

    ''' <summary>
    ''' The write order is instrument data, image 1, image 2, header. loadFile finds the end of the
    ''' instrument data by looking for these blocks in that same order, so a change here needs the
    ''' same change to that cascade.
    ''' </summary>
    Public Sub saveFile()
        If LoadedFilePath Is Nothing Then Return
        Dim totalWriteData As Byte() = New Byte() {}

        ' Copy the original instrument data to the output array (start with a blank output array)
        Array.Resize(totalWriteData, fileData_Instrument.Length)
        Array.Copy(fileData_Instrument, totalWriteData, fileData_Instrument.Length)

        ' And tack on any images (if there are any) (important to keep the order consistent, image 1 before image2)
        If fileData_Image1 IsNot Nothing Then
            totalWriteData = totalWriteData.Concat(fileData_Image1).ToArray
        End If
        If fileData_Image2 IsNot Nothing Then
            totalWriteData = totalWriteData.Concat(fileData_Image2).ToArray
        End If

        ' And tack on headers (if there are any)
        If fileData_Header IsNot Nothing Then
            totalWriteData = totalWriteData.Concat(fileData_Header).ToArray
        End If

        ' A failed write is reported to the user, and reloadFile then reads back whatever is
        ' still on disk.
        Try
            IO.File.WriteAllBytes(LoadedFilePath, totalWriteData)
        Catch ex As Exception
            ' report the failed write
            MsgBox("Unable to save " & LoadedFilePath & ": " & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub


    ''' <summary>
    ''' Four 7-byte slots start at offset 50. Each holds a big-endian wavelength, measurement and
    ''' reference (2 bytes each) and a flag byte. After the slots p is always 78, and the
    ''' test-standard block is checked at 88. getDate reads bytes 82 to 87 from the gap in between.
    ''' </summary>
    Private Sub loadFile_InstrumentData()
        Dim p As Integer = 50
        Dim u As Int16
        Dim r As Int16

        For c As Integer = 0 To 3
            ' Fetch raw wavelengths value
            measurements(c).wavelength = fileData_Instrument(p)
            measurements(c).wavelength <<= 8
            ' Big-endian: bytes &H05 &H1E give 1310.
            measurements(c).wavelength = measurements(c).wavelength Or fileData_Instrument(p + 1)

            ' Both 0 and 65535 mark an empty slot. The 7-byte step keeps later slots and the
            ' standard block aligned, and no grid row is added for this slot.
            If measurements(c).wavelength = 0 Or measurements(c).wavelength = 65535 Then
                ' Not enough space for all 8 configured ports in the LOTS
                ' skip forward to the next port data, and populate with nothing
                p += 7
                measurements(c).value = 0
                measurements(c).relative = 0
                measurements(c).reference = 0
                measurements(c).flag = 0
            Else
                p += 2

                ' Fetch raw measurement value
                u = fileData_Instrument(p)
                u <<= 8
                ' u is signed, so the raw value is hundredths of a dBm and may be negative. Bytes
                ' &HFC &H18 give -1000, shown as -10 dBm.
                u = u Or fileData_Instrument(p + 1)
                measurements(c).value = u / 100
                p += 2

                ' Fetch raw reference value
                r = fileData_Instrument(p)
                r <<= 8
                r = r Or fileData_Instrument(p + 1)
                measurements(c).reference = r / 100
                p += 2

                ' Fetch flag value
                measurements(c).flag = fileData_Instrument(p)
                p += 1

                ' Calculate relative
                measurements(c).relative = measurements(c).value - measurements(c).reference

                ' Update the table
                If activeFile Then
                    frmMain.LTS_DataGridView.Rows.Add(measurements(c).wavelength.ToString, measurements(c).value.ToString & " dBm", measurements(c).relative.ToString("F3") & " dB", measurements(c).reference.ToString & " dBm", "", "", "", "")
                End If
            End If
        Next

        ' Check for standard test information
        p += 10
        testStandard = &HFF
        Try
            ' &HA0 at offset 88 marks the test-standard block. A file too short to reach it throws
            ' here, and the catch leaves testStandard at &HFF, so the grid keeps the raw power
            ' columns.
            If fileData_Instrument(p) = &HA0 Then
                Dim floatConverterArray(3) As Byte
                Dim gridRow As Integer = 0
                p += 1
                testStandard = fileData_Instrument(p)
                p += 1
                ' Four budgets follow as big-endian singles at offsets 90 to 105. The bytes are
                ' reversed into the little-endian order BitConverter reads on this platform.
                For c As Integer = 0 To 3
                    floatConverterArray(0) = fileData_Instrument(p + 3)
                    floatConverterArray(1) = fileData_Instrument(p + 2)
                    floatConverterArray(2) = fileData_Instrument(p + 1)
                    floatConverterArray(3) = fileData_Instrument(p + 0)
                    measurements(c).budget = BitConverter.ToSingle(floatConverterArray, 0)
                    ' Loss is the negated relative value, and only a margin strictly above zero
                    ' passes. Example: a value of -12.35 dBm and a reference of -5.00 dBm give
                    ' relative -7.35 dB and loss 7.35. With a budget of 8.00 the margin is 0.65, a
                    ' pass. A margin of 0.00 fails.
                    measurements(c).loss = -measurements(c).relative
                    measurements(c).margin = Math.Round(measurements(c).budget - measurements(c).loss, 2)
                    measurements(c).pass = False
                    If measurements(c).margin > 0 Then
                        measurements(c).pass = True
                    End If
                    p += 4
                    If activeFile And measurements(c).wavelength <> 0 And measurements(c).wavelength <> 65535 Then
                        frmMain.LTS_DataGridView.Rows(gridRow).Cells(4).Value = If(measurements(c).pass, "Pass", "Fail")
                        frmMain.LTS_DataGridView.Rows(gridRow).Cells(5).Value = measurements(c).loss.ToString("f2")
                        frmMain.LTS_DataGridView.Rows(gridRow).Cells(6).Value = measurements(c).budget.ToString("f2")
                        frmMain.LTS_DataGridView.Rows(gridRow).Cells(7).Value = measurements(c).margin.ToString("f2")
                        gridRow += 1
                    End If
                Next
            End If
        Catch ex As Exception
            ' ignore missing standard test information
        End Try

        If activeFile = False Then
            Return
        End If

        ' Update Table Display
        Try
            ' &HFF means no test standard was found, so value, relative and reference are shown
            ' and pass, loss, budget and margin are hidden. Otherwise the reverse.
            If testStandard = &HFF Then
                frmMain.LTS_DataGridView.Columns(1).Visible = True
                frmMain.LTS_DataGridView.Columns(2).Visible = True
                frmMain.LTS_DataGridView.Columns(3).Visible = True
                frmMain.LTS_DataGridView.Columns(4).Visible = False
                frmMain.LTS_DataGridView.Columns(5).Visible = False
                frmMain.LTS_DataGridView.Columns(6).Visible = False
                frmMain.LTS_DataGridView.Columns(7).Visible = False
            Else
                frmMain.LTS_DataGridView.Columns(1).Visible = False
                frmMain.LTS_DataGridView.Columns(2).Visible = False
                frmMain.LTS_DataGridView.Columns(3).Visible = False
                frmMain.LTS_DataGridView.Columns(4).Visible = True
                frmMain.LTS_DataGridView.Columns(5).Visible = True
                frmMain.LTS_DataGridView.Columns(6).Visible = True
                frmMain.LTS_DataGridView.Columns(7).Visible = True
            End If
        Catch ex As Exception
            ' ignore overlapped calls
        End Try


    End Sub

    ''' <summary>
    ''' Skips the 10-byte start marker and passes everything after it to the decoder, including an
    ''' end marker if one has been appended.
    ''' </summary>
    Public Function getImage1() As Image
        Dim imgBytes As Byte()

        If fileData_Image1 Is Nothing Then
            Return Nothing
        End If

        imgBytes = fileData_Image1.Skip(10).Take(fileData_Image1.Length - 10).ToArray
        Return Image.FromStream(New IO.MemoryStream(imgBytes))
    End Function

    Public Function getImage2() As Image
        Dim imgBytes As Byte()

        If fileData_Image2 Is Nothing Then
            Return Nothing
        End If

        imgBytes = fileData_Image2.Skip(10).Take(fileData_Image2.Length - 10).ToArray
        Return Image.FromStream(New IO.MemoryStream(imgBytes))
    End Function

    ''' <summary>
    ''' byteArrayExtract drops the end marker, so this restores the block to the start, image, end
    ''' form that saveFile writes back.
    ''' </summary>
    Private Sub loadFile_ImageData1()
        '------------------------------------------------------------------------------
        ' Image 1
        '------------------------------------------------------------------------------
        If fileData_Image1 Is Nothing Then
            If activeFile Then
                frmMain.PictureBox_LTS_Image1.Image = Nothing
            End If
            Return
        End If

        If activeFile Then
            ' Decode before the end marker is appended. At this point the block is the start
            ' marker plus the raw image bytes, and getImage1 skips only the 10 start bytes.
            frmMain.PictureBox_LTS_Image1.Image = getImage1()
            frmMain.Button_LTS_Image1_SelectClear.Text = "Clear Image 1"
        End If

        ' Tack an end marker to the end of this block on the working data block
        ' Not going to tack an end marker onto the region that is read from the file originally
        ' but will append a complete end marker here - fixes a problem if there are two image blocks found later on (only the first one gets read in).
        fileData_Image1 = fileData_Image1.Concat(New Byte() {&H45, &H4E, &H44, &H5F, _
                                                             &H42, &H4D, &H50, &H31, _
                                                             &H17, &H1D}).ToArray
    End Sub

    Private Sub loadFile_ImageData2()
        '------------------------------------------------------------------------------
        ' Image 2
        '------------------------------------------------------------------------------
        If fileData_Image2 Is Nothing Then
            If activeFile Then
                frmMain.PictureBox_LTS_Image2.Image = Nothing
            End If
            Return
        End If

        If activeFile Then
            frmMain.PictureBox_LTS_Image2.Image = getImage2()
            frmMain.Button_LTS_Image2_SelectClear.Text = "Clear Image 2"
        End If

        ' Tack an end marker to the end of this block on the working data block
        ' Not going to tack an end marker onto the region that is read from the file originally
        ' but will append a complete end marker here - fixes a problem if there are two image blocks found later on (only the first one gets read in).
        fileData_Image2 = fileData_Image2.Concat(New Byte() {&H45, &H4E, &H44, &H5F, _
                                                             &H42, &H4D, &H50, &H32, _
                                                             &H17, &H1D}).ToArray
    End Sub

    ''' <summary>
    ''' The extracted block starts with the 10-byte start marker and has no end marker. After
    ''' skipping 10 bytes, every field ends in a NUL, and bytes after the last NUL are ignored.
    ''' </summary>
    Private Sub loadFile_HeaderData()
        Dim tmpByteArr As Byte()
        Dim tmpArrPos As Integer
        Dim tmpStringArr As String()

        ' If the file has no header block, take the date from the instrument data and bail
        If fileData_Header Is Nothing Then
            ' The test date comes from the instrument bytes through getDate. The "/" in a custom
            ' format is replaced by the current culture's date separator.
            HeaderInfo.TestDate = getDate(LoadedFilePath).ToString("MM/dd/yyyy")
            updateHeader_GUI()
            Return
        End If

        ' Pre clean the search array
        tmpByteArr = fileData_Header.Skip(10).Take(fileData_Header.Length - 10).ToArray()

        tmpArrPos = 0
        tmpStringArr = New String() {}

        For c As Integer = 0 To (tmpByteArr.Length - 1)

            If tmpByteArr(c) = &H0 Then
                Array.Resize(tmpStringArr, tmpStringArr.Length + 1)
                Dim foo As Byte() = tmpByteArr.Skip(tmpArrPos).Take(c - tmpArrPos).ToArray
                tmpStringArr(tmpStringArr.Length - 1) = Encoding.ASCII.GetString(foo)
                tmpArrPos = c + 1
            End If
        Next

        ' A field that holds a zero byte, or a missing field, changes the count and the whole
        ' header is discarded. Only the test date is then filled in, and the other fields keep the
        ' values set by clearAll.
        If tmpStringArr.Length <> 13 Then
            ' Bad processing, probably the header wasn't constructed properly, 
            ' the field count was not correct
            HeaderInfo.TestDate = getDate(LoadedFilePath).ToString("MM/dd/yyyy")
            updateHeader_GUI()
            Return
        End If

        HeaderInfo.Customer = tmpStringArr(0)
        HeaderInfo._Operator = tmpStringArr(1)
        HeaderInfo.Company = tmpStringArr(2)
        HeaderInfo.TestDate = tmpStringArr(3)
        HeaderInfo.CableID = tmpStringArr(4)
        HeaderInfo.FiberID = tmpStringArr(5)
        HeaderInfo.CableType = tmpStringArr(6)
        HeaderInfo.FiberType = tmpStringArr(7)
        HeaderInfo.LocationTo = tmpStringArr(8)
        HeaderInfo.LocationFrom = tmpStringArr(9)
        HeaderInfo.Notes = tmpStringArr(10)
        HeaderInfo.Image1Label = tmpStringArr(11)
        HeaderInfo.Image2Label = tmpStringArr(12)

        updateHeader_GUI()

        ' Re-append the end marker so that saveFile writes a complete block.
        fileData_Header = fileData_Header.Concat(New Byte() {&H45, &H4E, &H44, &H5F, _
                                                             &H48, &H45, &H41, &H44, _
                                                             &H17, &H1D}).ToArray
    End Sub

    ''' <summary>
    ''' Returns False for a file without the signature before anything is cleared, so the previous
    ''' file stays loaded. LoadedFilePath is set before the blocks are parsed because
    ''' loadFile_HeaderData passes it to getDate.
    ''' </summary>
    Public Function loadFile(ByVal path As String) As Boolean

        ' Pre-qualify our new file to the load
        If isLTSFile(path) = False Then Return False

        clearAll()

        LoadedFilePath = path
        Dim allFileData As Byte() = IO.File.ReadAllBytes(path)

        Dim temp_s() As Byte = New Byte() {}
        Dim temp_e() As Byte = New Byte() {}

        fileData_Instrument = allFileData
        fileData_Image1 = Nothing
        fileData_Image2 = Nothing
        fileData_Header = Nothing

        temp_s = {}
        temp_e = {&H42, &H4D, &H50, &H31, _
                  &HB, &HD, &H11, &H13, &H17, &H1D}
        ' The instrument data ends where the first block begins. The checks go image 1, then image
        ' 2, then header, which is the order saveFile writes them, so the earliest block present
        ' is found first. fileData_Instrument was preset to the whole file and stays that way when
        ' no marker is found.
        If byteArrayExtract(temp_s, temp_e, allFileData, fileData_Instrument) = False Then
            ' Unable to locate the start of a BMP1 image block, check for a BMP2 block
            temp_s = {}
            temp_e = {&H42, &H4D, &H50, &H32, _
                      &HB, &HD, &H11, &H13, &H17, &H1D}

            If byteArrayExtract(temp_s, temp_e, allFileData, fileData_Instrument) = False Then
                ' Unable to locate the start of a BMP2 image block, check for a HEAD (headers) block
                temp_e = {}
                temp_s = {&H48, &H45, &H41, &H44, _
                          &HB, &HD, &H11, &H13, &H17, &H1D}

                ' The arguments are swapped on purpose. The empty array is the start marker, so
                ' the extract runs from byte 0 up to the header start marker.
                If byteArrayExtract(temp_e, temp_s, allFileData, fileData_Instrument) = False Then
                    ' No marker found, the whole file is instrument data.
                End If
            End If
        End If


        '==============================================================================
        ' Extract image 1 parts
        '------------------------------------------------------------------------------
        ' Image 1
        '------------------------------------------------------------------------------
        temp_s = {&H42, &H4D, &H50, &H31, _
                  &HB, &HD, &H11, &H13, &H17, &H1D}
        temp_e = {&H45, &H4E, &H44, &H5F, &H42, &H4D, &H50, &H31, &H17, &H1D}
        ' Only the first block of each kind is read. When a block is absent the field stays
        ' Nothing from the reset above.
        byteArrayExtract(temp_s, temp_e, allFileData, fileData_Image1)

        '------------------------------------------------------------------------------
        ' Image 2
        '------------------------------------------------------------------------------
        temp_s = {&H42, &H4D, &H50, &H32, _
                  &HB, &HD, &H11, &H13, &H17, &H1D}
        temp_e = {&H45, &H4E, &H44, &H5F, &H42, &H4D, &H50, &H32, &H17, &H1D}
        byteArrayExtract(temp_s, temp_e, allFileData, fileData_Image2)

        '------------------------------------------------------------------------------
        ' HEADER
        '------------------------------------------------------------------------------
        temp_s = {&H48, &H45, &H41, &H44, _
                  &HB, &HD, &H11, &H13, &H17, &H1D}
        temp_e = {&H45, &H4E, &H44, &H5F, &H48, &H45, &H41, &H44, &H17, &H1D}
        byteArrayExtract(temp_s, temp_e, allFileData, fileData_Header)


        '==============================================================================
        ' Load Instrument Data
        loadFile_InstrumentData()

        '==============================================================================
        ' Load Image data if present in file
        ' Image 1
        loadFile_ImageData1()

        ' Image 2
        loadFile_ImageData2()

        '==============================================================================
        ' Load Header data if present in file
        loadFile_HeaderData()

        If activeFile Then
            frmMain.GroupBox_LTS_File.Text = "File - " & IO.Path.GetFileNameWithoutExtension(path)
        End If

        selectTableFormat()
        enableControls()
        Return True
    End Function

    Public Sub unloadFile()
        clearAll()
        LoadedFilePath = Nothing
        If activeFile Then
            frmMain.GroupBox_LTS_File.Text = "File - [None]:"
        End If
    End Sub

    ''' <summary>
    ''' Makes a round trip through the disk. The attach and remove methods rely on it to split the
    ''' blocks again, redraw the picture and restore the end markers.
    ''' </summary>
    Public Sub reloadFile()
        saveFile()
        loadFile(LoadedFilePath)
    End Sub

    ''' <summary>
    ''' Checks only the first 10 bytes, but reads the whole file to do so.
    ''' </summary>
    Public Shared Function isLTSFile(ByVal path As String) As Boolean
        Dim fileBuff As Byte()

        fileBuff = IO.File.ReadAllBytes(path)
        If fileBuff.Length < 10 Then Return False

        '   "SOF",&H0,0,1,"LTS",0

        If fileBuff(0) <> &H53 Then Return False ' "S"
        If fileBuff(1) <> &H4F Then Return False ' "O"
        If fileBuff(2) <> &H46 Then Return False ' "F"
        If fileBuff(3) <> &H0 Then Return False ' NULL
        If fileBuff(4) <> &H0 Then Return False ' NULL
        If fileBuff(5) <> &H1 Then Return False ' Version 1
        If fileBuff(6) <> &H4C Then Return False ' "L"
        If fileBuff(7) <> &H54 Then Return False ' "T"
        If fileBuff(8) <> &H53 Then Return False ' "S"
        If fileBuff(9) <> &H0 Then Return False ' NULL

        Return True
    End Function

    ''' <summary>
    ''' Month, day and year are big-endian 16-bit values at offsets 82, 84 and 86. An impossible
    ''' date such as month 13 makes the constructor throw, and today's date is returned. An
    ''' unreadable file returns the current time instead.
    ''' </summary>
    Public Shared Function getDate(ByVal path As String) As Date
        Dim fileBuff As Byte()
        Dim fileYear As UInt16
        Dim fileMonth As UInt16
        Dim fileDay As UInt16

        Try
            fileBuff = IO.File.ReadAllBytes(path)
        Catch
            Return Date.Now
        End Try

        If fileBuff.Length < 88 Then Return New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)

        fileMonth = fileBuff(82)
        fileMonth <<= 8
        fileMonth = fileMonth Or fileBuff(83)

        fileDay = fileBuff(84)
        fileDay <<= 8
        fileDay = fileDay Or fileBuff(85)

        fileYear = fileBuff(86)
        fileYear <<= 8
        fileYear = fileYear Or fileBuff(87)

        Try
            Return New Date(fileYear, fileMonth, fileDay)
        Catch ex As Exception
            ' Bad date
            Return New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
        End Try
    End Function


End Class
