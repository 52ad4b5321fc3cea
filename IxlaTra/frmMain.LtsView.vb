' Loads loss-test-set result files into DataGridView1, keeping each reading's absolute text in a
' cell's Value and its relative text in the same cell's Tag, so the view button only has to swap
' the two through LTS_SetView_dBm or LTS_SetView_dB. Both loaders decode big-endian fields with
' EndianSwap, route each wavelength to a named column and tick the matching toolbar check, whose
' CheckStateChanged handler shows or hides one of columns 0 to 5. LTS_Download collects 10000
' records of 24 bytes over the serial link into a tagged text file, and LTS_ExportCSV writes
' selected files as CSV through the LTS class. The jump box and the grid's Scroll handler keep
' each other in step.
Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Math
Imports System.Drawing.Printing
Imports System.Security.Permissions

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the grid to absolute values after the relative view by exchanging Value and Tag in
    ''' every data cell whose text does not carry "dBm" (or "N/A") past its first character, which
    ''' puts the text saved in the Tag back on screen. A cell already showing an absolute reading
    ''' such as "-12.34 dBm" is left as it is.
    ''' </summary>
    Public Sub LTS_SetView_dBm()
        For Each row As DataGridViewRow In DataGridView1.Rows
            For Each cell As DataGridViewCell In row.Cells
                ' Cells without a valid position are skipped because the lookups below index the
                ' grid by RowIndex and ColumnIndex.
                If cell.RowIndex < 0 OrElse cell.ColumnIndex < 0 Then Continue For
                ' Empty cells, such as wavelength columns that no reading filled, have no value
                ' and are skipped.
                If cell.Value Is Nothing Then Continue For
                'Don't change column headers
                Dim cellStr As String = CStr(cell.Value)
                Dim idx As Integer = 0
                idx = cellStr.IndexOf("dBm")
                ' IndexOf returns -1 when the text is absent, and only a match after position 0
                ' skips the cell; for example, "+01.50 dBm" finds "dBm" at 7.
                If idx > 0 Then Continue For
                idx = cellStr.IndexOf("N/A")
                If idx > 0 Then Continue For
                ' The shown text is saved before it is overwritten so that the Tag can receive it
                ' in the next step; because both forms stay in the cell, toggling back and forth
                ' loses nothing.
                Dim temp As String = CStr(DataGridView1.Rows(cell.RowIndex).Cells(cell.ColumnIndex).Value)
                DataGridView1.Rows(cell.RowIndex).Cells(cell.ColumnIndex).Value = DataGridView1.Rows(cell.RowIndex).Cells(cell.ColumnIndex).Tag
                DataGridView1.Rows(cell.RowIndex).Cells(cell.ColumnIndex).Tag = temp
            Next
        Next

    End Sub

#Region "Network Byte Order helper functions..."

    ''' <summary>
    ''' Reverses the four bytes of a 32-bit value by taking them from lowest to highest and shifting
    ''' each one up, so &amp;H12345678 becomes &amp;H78563412. Applying it twice returns the
    ''' original value.
    ''' </summary>
    Function EndianSwap(ByVal val As UInteger) As UInteger
        Dim temp As UInteger = 0

        ' For the example above, temp is &H78 after this step, then &H7856, &H785634 and finally
        ' &H78563412.
        temp = val And &HFF
        temp <<= 8
        temp = temp Or ((val >> 8) And &HFF)
        temp <<= 8
        temp = temp Or ((val >> 16) And &HFF)
        temp <<= 8
        temp = temp Or ((val >> 24) And &HFF)

        Return temp
    End Function

    ''' <summary>
    ''' Swaps the two bytes of an unsigned 16-bit value, so &amp;H1234 becomes &amp;H3412.
    ''' </summary>
    Function EndianSwap(ByVal val As UShort) As UShort
        Dim temp As UShort = 0

        temp = val And &HFFS
        temp <<= 8
        temp = temp Or ((val >> 8) And &HFFS)

        Return temp
    End Function

    ''' <summary>
    ''' Signed swap used for power and reference readings. Masking with &amp;HFF after the right
    ''' shift removes the sign bits that &gt;&gt; copies in for negative values, and VB shifts wrap
    ''' instead of raising overflow, so the result can turn negative. Example: big-endian bytes FF
    ''' 38 (-200) are read little-endian as &amp;H38FF, and the swap yields &amp;HFF38, which is
    ''' -200 again.
    ''' </summary>
    Function EndianSwap(ByVal val As Short) As Short
        Dim temp As Short = 0

        temp = val And &HFFS
        temp <<= 8
        temp = temp Or ((val >> 8) And &HFFS)

        Return temp
    End Function

    ''' <summary>
    ''' Converts dBm to linear power scaled to the unit the 5000A loader picks with the same
    ''' thresholds: 10^(dBm/10) is milliwatts, below -20 dBm the result is multiplied by 1000 to
    ''' give microwatts, and below -40 dBm by 1000000 to give nanowatts. For example, 0 dBm gives 1
    ''' (mW), -30 dBm gives 0.001 times 1000 = 1 (uW), and -50 dBm gives 0.00001 times 1000000 = 10
    ''' (nW).
    ''' </summary>
    Function dBmToWatt(ByVal val As Double) As Double
        Dim retVal As Double = 0

        retVal = val / 10.0R
        retVal = 10 ^ retVal
        If val < -40 Then
            retVal = retVal * 1000000
        ElseIf val < -20 Then
            retVal = retVal * 1000
        End If

        Return retVal
    End Function

#End Region

    ''' <summary>
    ''' Parses the 5000A layout, with node.Name as the file path. The layout is an 11-character
    ''' header, a 4-byte header length, an ORL flag, four 9-byte readings (big-endian wavelength,
    ''' then power and reference in hundredths of a dB, a reference-used flag, a valid flag and a
    ''' spare byte) and 4 more bytes. With single-byte header characters that totals 11 + 4 + 1 + 36
    ''' + 4 = 56 bytes, the size LTS_Load7000AFile routes here. All four readings go into one grid
    ''' row.
    ''' </summary>
    Public Sub LTS_Load5000AFile(ByRef node As TreeNode)
        Dim reader As BinaryReader
        Dim unit As String
        Dim wavelength As Integer
        Dim value As Double
        Dim relativeValue As Double
        Dim refValid As Boolean

        'Open the file...
        reader = New BinaryReader(File.Open(node.Name, FileMode.Open))
        reader.ReadChars(11) 'DOS header
        ' The return value is discarded; the call only moves the reader past the four length
        ' bytes.
        EndianSwap(reader.ReadUInt32()) 'Header length
        ' ReadBoolean treats any non-zero byte as True; when the flag is set, readings are later
        ' shown in linear power units instead of dBm.
        Dim isOrl As Boolean = reader.ReadBoolean() 'read in Plugin type O/E
        Dim w1 As UShort = EndianSwap(reader.ReadUInt16()) 'wave
        Dim p1 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p1r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b1R As Boolean = reader.ReadBoolean() 'b1 or b2 reference is used
        Dim b1 As Boolean = reader.ReadBoolean() 'Is the measurement Valid
        reader.ReadBoolean() '(Undefined)

        Dim w2 As UShort = EndianSwap(reader.ReadUInt16()) 'wave
        Dim p2 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p2r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b2R As Boolean = reader.ReadBoolean() 'b1 or b2 reference is used
        Dim b2 As Boolean = reader.ReadBoolean() 'Is the measurement Valid
        reader.ReadBoolean() '(Undefined)

        Dim w3 As UShort = EndianSwap(reader.ReadUInt16()) 'wave
        Dim p3 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p3r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b3R As Boolean = reader.ReadBoolean() 'b1 or b2 reference is used
        Dim b3 As Boolean = reader.ReadBoolean() 'Is the measurement Valid
        reader.ReadBoolean() '(Undefined)

        Dim w4 As UShort = EndianSwap(reader.ReadUInt16()) 'wave
        Dim p4 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p4r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b4R As Boolean = reader.ReadBoolean() 'b1 or b2 reference is used
        Dim b4 As Boolean = reader.ReadBoolean() 'Is the measurement Valid
        reader.ReadBoolean() '(Undefined)
        Dim id As Byte() = New Byte(3) {}
        ' Skips the four bytes that follow the last reading.
        reader.ReadBytes(4)
        ' Reads an optional trailer of 1 + 10 + 4 bytes, where the first of the last four bytes
        ' decides the unit. A 56-byte file ends before the trailer, so the first ReadBoolean
        ' throws EndOfStreamException and the Catch sets " dBm".
        Try
            reader.ReadBoolean()
            reader.ReadBytes(10)
            If ChrW(reader.ReadBytes(4)(0)) = "O" Then
                unit = " ORL"
            ElseIf isOrl = True Then
                ' With the ORL flag set, unit is left unassigned here because the loop replaces it
                ' with nW, uW or mW for each reading.
                Exit Try
            Else
                unit = " dBm"
            End If
        Catch ex As Exception
            unit = " dBm"
        End Try

        Dim b850 As Boolean = False
        Dim b1300 As Boolean = False
        Dim b1310 As Boolean = False
        Dim b1490 As Boolean = False
        Dim b1550 As Boolean = False
        Dim b1625 As Boolean = False

        ' Layout is suspended while the grid is rebuilt; existing rows are removed and column 6 is
        ' hidden for this view.
        DataGridView1.SuspendLayout()
        DataGridView1.Rows.Clear()
        DataGridView1.Columns(6).Visible = False

        ' A single row labelled "1" receives every reading, each in the column for its wavelength.
        DataGridView1.Rows.Add()
        DataGridView1.Rows(DataGridView1.Rows.Count - 1).Visible = True
        DataGridView1.Rows(DataGridView1.Rows.Count - 1).HeaderCell.Value = "1"
        For i As Integer = 1 To 4
            Dim temp As String = i.ToString
            If i = 1 Then
                wavelength = w1 'wavelength for the current test
                ' Readings are stored in hundredths of a dB, so a raw -1234 becomes -12.34.
                value = p1 / 100.0R 'Power reading
                relativeValue = p1r / 100.0R 'reletive to reference
                refValid = b1R 'b1R = reference used
            ElseIf i = 2 Then
                wavelength = w2
                value = p2 / 100.0R
                relativeValue = p2r / 100.0R
                refValid = b2R
            ElseIf i = 3 Then
                wavelength = w3
                value = p3 / 100.0R
                relativeValue = p3r / 100.0R
                refValid = b3R
            ElseIf i = 4 Then
                wavelength = w4
                value = p4 / 100.0R
                relativeValue = p4r / 100.0R
                refValid = b4R
            End If

            ' The dBm figure is kept because the sentinel test and the relative value below must
            ' use dBm even after value is converted to linear power.
            Dim dBmValue As Double = value
            ' The unit is chosen per reading from the dBm value with the same -40 and -20
            ' thresholds that dBmToWatt uses, so the number and its unit agree; for example, -30
            ' dBm is shown as 1 with "uW".
            If isOrl = True Then
                If value < -40 Then
                    unit = "nW"
                ElseIf value < -20 Then
                    unit = "uW"
                Else
                    unit = "mW"
                End If
                value = dBmToWatt(value)
            End If

            Dim header As String
            ' Only six wavelengths have columns, and any other wavelength skips the reading
            ' through Continue For, so its data is not shown. A repeated wavelength overwrites the
            ' earlier reading in the same cell.
            If wavelength = 850 Then
                b850 = True
                header = "c850"
            ElseIf wavelength = 1300 Then
                b1300 = True
                header = "c1300"
            ElseIf wavelength = 1310 Then
                b1310 = True
                header = "c1310"
            ElseIf wavelength = 1490 Then
                b1490 = True
                header = "c1490"
            ElseIf wavelength = 1550 Then
                b1550 = True
                header = "c1550"
            ElseIf wavelength = 1625 Then
                b1625 = True
                header = "c1625"
            Else
                Continue For
            End If
            Dim strValue As String
            Dim strRelativeValue As String
            ' -327.68 is the raw Int16 minimum -32768 divided by 100; the code treats it as no
            ' reading and shows dashes in both views.
            If (dBmValue = -327.68) Or (dBmValue = 327.68) Then
                strValue = "-----------------"
                strRelativeValue = "-----------------"
            Else
                ' "00.00" pads to two integer digits and two decimals, and only non-negative
                ' numbers get an explicit "+": 3.5 gives "+03.50 dBm" and -12.34 gives "-12.34
                ' dBm".
                If value >= 0 Then
                    strValue = "+" & Format(value, "00.00").ToString() & unit
                Else
                    strValue = Format(value, "00.00").ToString() & unit
                End If
                ' A relative value is shown only when the file marks the reference as used and the
                ' reference is not the sentinel; otherwise the Tag holds "N/A".
                If (refValid = False) Or (relativeValue = -327.68 Or relativeValue = 327.68) Then
                    strRelativeValue = "N/A"
                Else
                    ' Relative loss is the reading minus the reference in dB; for example, -12.34
                    ' minus -10.00 gives "-02.34 dB".
                    If ((dBmValue - relativeValue) >= 0) Then
                        strRelativeValue = "+" & Format(dBmValue - relativeValue, "00.00").ToString() & " dB"
                    Else
                        strRelativeValue = Format(dBmValue - relativeValue, "00.00").ToString() & " dB"
                    End If
                End If
            End If
            ' The absolute text goes into Value and the relative text into Tag, and the view
            ' toggle depends on this pairing.
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(header).Value = strValue
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(header).Tag = strRelativeValue
        Next

        ' Each wavelength check mirrors whether the file held that wavelength. Changing a check
        ' state raises CheckStateChanged, whose handler shows or hides the matching column, while
        ' leaving the state unchanged raises nothing.
        If b850 = True Then
            TSB_LTS_chk850.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk850.CheckState = CheckState.Unchecked
        End If
        If b1300 = True Then
            TSB_LTS_chk1300.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1300.CheckState = CheckState.Unchecked
        End If
        If b1310 = True Then
            TSB_LTS_chk1310.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1310.CheckState = CheckState.Unchecked
        End If
        If b1490 = True Then
            TSB_LTS_chk1490.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1490.CheckState = CheckState.Unchecked
        End If
        If b1550 = True Then
            TSB_LTS_chk1550.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1550.CheckState = CheckState.Unchecked
        End If
        If b1625 = True Then
            TSB_LTS_chk1625.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1625.CheckState = CheckState.Unchecked
        End If

        DataGridView1.ResumeLayout()
        reader.Close()
    End Sub


    ''' <summary>
    ''' Parses the 7000A layout, but a file of exactly 56 bytes is handed to LTS_Load5000AFile
    ''' instead. Otherwise the method reads an 11-character header, a 4-byte length and four 7-byte
    ''' readings (big-endian wavelength, power and reference in hundredths of a dB, and a valid
    ''' flag), with no ORL flag and no trailer. Each recognised reading gets its own grid row.
    ''' </summary>
    Public Sub LTS_Load7000AFile(ByRef node As TreeNode)
        Dim reader As BinaryReader
        'Get the file size
        Dim fi As FileInfo = New FileInfo(node.Name)
        If fi.Length = 56 Then
            ' Exit Sub keeps the 5000A result from being overwritten by parsing the same file
            ' again in this layout.
            LTS_Load5000AFile(node)
            Exit Sub
        End If
        'Open the file...
        reader = New BinaryReader(File.Open(node.Name, FileMode.Open))
        reader.ReadChars(11) 'DOS header
        EndianSwap(reader.ReadUInt32()) 'Header length
        ' The wavelength is read as a signed 16-bit value here, unlike the unsigned field in the
        ' 5000A layout; the six known wavelengths fit either way.
        Dim w1 As Short = EndianSwap(reader.ReadInt16()) 'wave
        Dim p1 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p1r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b1 As Boolean = reader.ReadBoolean() 'Is the measurement Valid

        Dim w2 As Short = EndianSwap(reader.ReadInt16()) 'wave
        Dim p2 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p2r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b2 As Boolean = reader.ReadBoolean() 'Is the measurement Valid

        Dim w3 As Short = EndianSwap(reader.ReadInt16()) 'wave
        Dim p3 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p3r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b3 As Boolean = reader.ReadBoolean() 'Is the measurement Valid

        Dim w4 As Short = EndianSwap(reader.ReadInt16()) 'wave
        Dim p4 As Short = EndianSwap(reader.ReadInt16()) 'PWR
        Dim p4r As Short = EndianSwap(reader.ReadInt16()) 'PWR referece
        Dim b4 As Boolean = reader.ReadBoolean() 'Is the measurement Valid

        Dim b850 As Boolean = False
        Dim b1300 As Boolean = False
        Dim b1310 As Boolean = False
        Dim b1490 As Boolean = False
        Dim b1550 As Boolean = False
        Dim b1625 As Boolean = False

        DataGridView1.SuspendLayout()
        DataGridView1.Rows.Clear()
        DataGridView1.Columns(6).Visible = False
        Dim wavelength As Integer
        Dim value As Double
        Dim relativeValue As Double
        For i As Integer = 1 To 4
            Dim temp As String = i.ToString
            If i = 1 Then
                wavelength = w1 'wavelength for the current test
                value = p1 / 100.0R 'Power reading
                relativeValue = p1r / 100.0R 'reletive to reference
            ElseIf i = 2 Then
                wavelength = w2
                value = p2 / 100.0R
                relativeValue = p2r / 100.0R
            ElseIf i = 3 Then
                wavelength = w3
                value = p3 / 100.0R
                relativeValue = p3r / 100.0R
            ElseIf i = 4 Then
                wavelength = w4
                value = p4 / 100.0R
                relativeValue = p4r / 100.0R
            End If

            Dim header As String
            If wavelength = 850 Then
                b850 = True
                header = "c850"
            ElseIf wavelength = 1300 Then
                b1300 = True
                header = "c1300"
            ElseIf wavelength = 1310 Then
                b1310 = True
                header = "c1310"
            ElseIf wavelength = 1490 Then
                b1490 = True
                header = "c1490"
            ElseIf wavelength = 1550 Then
                b1550 = True
                header = "c1550"
            ElseIf wavelength = 1625 Then
                b1625 = True
                header = "c1625"
            Else
                ' An unrecognised wavelength is skipped before a row is added, so it leaves no
                ' empty row, but the row headers use i and can therefore jump, for example 1, 3,
                ' 4.
                Continue For
            End If
            Dim strValue As String
            Dim strRelativeValue As String
            DataGridView1.Rows.Add()
            ' The new row stays hidden while its text is built and is made visible once it is
            ' filled.
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).Visible = False
            ' Only the power is tested against the sentinel here because this layout has no
            ' reference-used flag.
            If (value = -327.68) Or (value = 327.68) Then
                strValue = "-----------------"
                strRelativeValue = "-----------------"
            Else
                If value >= 0 Then
                    strValue = "+" & Format(value, "00.00").ToString() & " dBm"
                Else
                    strValue = Format(value, "00.00").ToString() & " dBm"
                End If
                ' When the reference is the sentinel, the relative text repeats the absolute
                ' reading unformatted with " dB": -12.34 gives "-12.34 dB", and 3.5 gives "+3.5
                ' dB" rather than "+03.50 dB".
                If relativeValue = -327.68 Then
                    If value >= 0 Then
                        strRelativeValue = "+" & value.ToString() & " dB"
                    Else
                        strRelativeValue = value.ToString() & " dB"
                    End If
                ElseIf value - relativeValue >= 0 Then
                    strRelativeValue = "+" & Format(value - relativeValue, "00.00").ToString() & " dB"
                Else
                    strRelativeValue = Format(value - relativeValue, "00.00").ToString() & " dB"
                End If
            End If
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).Visible = True
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).HeaderCell.Value = i.ToString
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(header).Value = strValue
            DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(header).Tag = strRelativeValue
        Next

        If b850 = True Then
            TSB_LTS_chk850.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk850.CheckState = CheckState.Unchecked
        End If
        If b1300 = True Then
            TSB_LTS_chk1300.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1300.CheckState = CheckState.Unchecked
        End If
        If b1310 = True Then
            TSB_LTS_chk1310.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1310.CheckState = CheckState.Unchecked
        End If
        If b1490 = True Then
            TSB_LTS_chk1490.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1490.CheckState = CheckState.Unchecked
        End If
        If b1550 = True Then
            TSB_LTS_chk1550.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1550.CheckState = CheckState.Unchecked
        End If
        If b1625 = True Then
            TSB_LTS_chk1625.CheckState = CheckState.Checked
        Else
            TSB_LTS_chk1625.CheckState = CheckState.Unchecked
        End If

        DataGridView1.ResumeLayout()
        reader.Close()
    End Sub


    ''' <summary>
    ''' Fetches a full result memory over the serial link and saves it in My.Settings.FileDirectory
    ''' under a name built from the current month, day, year, hour and minute, with no zero padding.
    ''' A StreamWriter on an existing path overwrites it, so of two downloads in the same minute
    ''' only the second is kept.
    ''' </summary>
    Public Sub LTS_Download()
        Dim byteCount As Integer = 0

        Dim x As Integer
        Dim fileArray(0 To 10000 - 1)() As Byte

        Dim temp1 As UInt16
        Dim temp2 As Int16
        Dim temp3 As Int16
        Dim fname As String = My.Settings.FileDirectory
        Dim bname As String = Now.Month.ToString + "-" + Now.Day.ToString + "-" + _
            Now.Year.ToString + " " + Now.Hour.ToString + "-" + Now.Minute.ToString + ".lts"
        Dim writer As StreamWriter = New StreamWriter(fname & "\" & bname)

        SerialPortData.Remove(0)
        SerialPortData.Remove(0)
        SerialPortData.Remove(0)

        ' 1000 * 240 = 240000 bytes is exactly the 10000 records of 24 bytes read below, and
        ' GetNewBytes(False) is called until the write index reaches that count. Progress is
        ' WriteIndex / 240000 * 100, so 120000 bytes shows 50%, and Invoke runs the tooltip update
        ' on the form's UI thread.
        Do Until SerialPortData.GetWriteIndex() >= 1000 * 240
            GetNewBytes(False)
            Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), "LTS file download in progress... " & Convert.ToInt16(SerialPortData.WriteIndex / (1000 * 240) * 100) & "%", _
           TSB_ConnectionStatus.Bounds.X - 180, TSB_ConnectionStatus.Bounds.Y + 30)
        Loop

        ' Each 24-byte record holds four 6-byte readings: a big-endian unsigned wavelength, then
        ' signed power and signed reference in hundredths of a dB. Record x is taken from byte
        ' offset 24 * x.
        For x = 0 To 10000 - 1
            fileArray(x) = SerialPortData.Read(byteCount, 24)
            byteCount = byteCount + 24

            ' Byte pairs are joined high byte first. For Int16 the shift wraps instead of
            ' overflowing, so bytes FF 38 give &HFF38, which is -200 and is written as -2.
            temp1 = fileArray(x)(0)
            temp1 = temp1 << 8
            temp1 = temp1 Or fileArray(x)(1)

            temp2 = fileArray(x)(2)
            temp2 = temp2 << 8
            temp2 = temp2 Or fileArray(x)(3)

            temp3 = fileArray(x)(4)
            temp3 = temp3 << 8
            temp3 = temp3 Or fileArray(x)(5)

            ' A zero wavelength marks an empty slot, which is left out. A filled slot of record 5,
            ' reading 2 is written as "<F5.2>", the wavelength, the power, the reference,
            ' "</F5.2>" and a blank line.
            If temp1 > 0 Then
                writer.WriteLine("<F" & x.ToString & ".1>")
                writer.WriteLine(temp1.ToString)
                ' ToString uses the current culture, so the decimal separator in the file follows
                ' the machine's settings.
                writer.WriteLine((temp2 / 100.0R).ToString)
                writer.WriteLine((temp3 / 100.0R).ToString)
                writer.WriteLine("</F" & x.ToString & ".1>")
                writer.WriteLine()
            End If


            temp1 = fileArray(x)(6)
            temp1 = temp1 << 8
            temp1 = temp1 Or fileArray(x)(7)

            temp2 = fileArray(x)(8)
            temp2 = temp2 << 8
            temp2 = temp2 Or fileArray(x)(9)

            temp3 = fileArray(x)(10)
            temp3 = temp3 << 8
            temp3 = temp3 Or fileArray(x)(11)

            If temp1 > 0 Then
                writer.WriteLine("<F" & x.ToString & ".2>")
                writer.WriteLine(temp1.ToString)
                writer.WriteLine((temp2 / 100.0R).ToString)
                writer.WriteLine((temp3 / 100.0R).ToString)
                writer.WriteLine("</F" & x.ToString & ".2>")
                writer.WriteLine()
            End If

            temp1 = fileArray(x)(12)
            temp1 = temp1 << 8
            temp1 = temp1 Or fileArray(x)(13)

            temp2 = fileArray(x)(14)
            temp2 = temp2 << 8
            temp2 = temp2 Or fileArray(x)(15)

            temp3 = fileArray(x)(16)
            temp3 = temp3 << 8
            temp3 = temp3 Or fileArray(x)(17)

            If temp1 > 0 Then
                writer.WriteLine("<F" & x.ToString & ".3>")
                writer.WriteLine(temp1.ToString)
                writer.WriteLine((temp2 / 100.0R).ToString)
                writer.WriteLine((temp3 / 100.0R).ToString)
                writer.WriteLine("</F" & x.ToString & ".3>")
                writer.WriteLine()
            End If

            temp1 = fileArray(x)(18)
            temp1 = temp1 << 8
            temp1 = temp1 Or fileArray(x)(19)

            temp2 = fileArray(x)(20)
            temp2 = temp2 << 8
            temp2 = temp2 Or fileArray(x)(21)

            temp3 = fileArray(x)(22)
            temp3 = temp3 << 8
            temp3 = temp3 Or fileArray(x)(23)

            If temp1 > 0 Then
                writer.WriteLine("<F" & x.ToString & ".4>")
                writer.WriteLine(temp1.ToString)
                writer.WriteLine((temp2 / 100.0R).ToString)
                writer.WriteLine((temp3 / 100.0R).ToString)
                writer.WriteLine("</F" & x.ToString & ".4>")
                writer.WriteLine()
            End If
        Next
        ' Closing flushes the buffered text to the file before completion is reported.
        writer.Close()
        Invoke(New UpdateConnectionToolTip_Delegate(AddressOf UpdateConnectionToolTip), "LTS file download complete!", _
           TSB_ConnectionStatus.Bounds.X - 110, TSB_ConnectionStatus.Bounds.Y + 30)

    End Sub

    ''' <summary>
    ''' Scrolls the grid so that the typed row number becomes the first displayed row. Text that is
    ''' not a whole number, including an empty box, makes Convert.ToInt32 throw and turns the box
    ''' red. A number outside the row range is swallowed by the inner Catch and leaves the box
    ''' white.
    ''' </summary>
    Public Sub LTS_JumpTo(ByVal sedner As Object, ByVal e As EventArgs) Handles TSB_LTS_JumpToTextBox.TextChanged
        Try
            Dim RowIndex As Integer = Convert.ToInt32(TSB_LTS_JumpToTextBox.Text)
            ' Returning early when the grid already shows that row ends the round trip that begins
            ' when LTS_Scroll writes the row number into this box.
            If RowIndex = DataGridView1.FirstDisplayedScrollingRowIndex Then Exit Sub
            TSB_LTS_JumpToTextBox.BackColor = Color.White
            Try
                DataGridView1.FirstDisplayedScrollingRowIndex = RowIndex
            Catch
            End Try
        Catch
            TSB_LTS_JumpToTextBox.BackColor = Color.Red
        End Try
    End Sub

    ''' <summary>
    ''' Writes the first displayed row index into the jump box after each scroll. This raises
    ''' TextChanged and so LTS_JumpTo, which returns at once because the numbers match. If the box
    ''' does not hold a number, the conversion throws and the box is left unchanged.
    ''' </summary>
    Public Sub LTS_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DataGridView1.Scroll
        Try
            If (Convert.ToInt32(TSB_LTS_JumpToTextBox.Text) = DataGridView1.FirstDisplayedScrollingRowIndex) Then Exit Sub
            TSB_LTS_JumpToTextBox.Text = DataGridView1.FirstDisplayedScrollingRowIndex.ToString
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Each wavelength check drives one column by index, from 850 with column 0 up to 1625 with
    ''' column 5.
    ''' </summary>
    Public Sub LTS_chk850_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles TSB_LTS_chk850.CheckStateChanged
        DataGridView1.Columns(0).Visible = TSB_LTS_chk850.Checked
    End Sub

    Public Sub LTS_chk1300_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles TSB_LTS_chk1300.CheckStateChanged
        DataGridView1.Columns(1).Visible = TSB_LTS_chk1300.Checked
    End Sub

    Public Sub LTS_chk1310_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles TSB_LTS_chk1310.CheckStateChanged
        DataGridView1.Columns(2).Visible = TSB_LTS_chk1310.Checked
    End Sub

    Public Sub LTS_chk1490_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles TSB_LTS_chk1490.CheckStateChanged
        DataGridView1.Columns(3).Visible = TSB_LTS_chk1490.Checked
    End Sub

    Public Sub LTS_chk1550_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles TSB_LTS_chk1550.CheckStateChanged
        DataGridView1.Columns(4).Visible = TSB_LTS_chk1550.Checked
    End Sub

    Public Sub LTS_chk1625_Click(ByVal Sender As Object, ByVal e As EventArgs) Handles TSB_LTS_chk1625.CheckStateChanged
        DataGridView1.Columns(5).Visible = TSB_LTS_chk1625.Checked
    End Sub

    ''' <summary>
    ''' The button text names the view on screen after the click. Clicking while it reads "Absolute
    ''' (dBm)" switches to relative values and relabels the button, and any other text switches back
    ''' to absolute; each switch swaps Value and Tag in the cells.
    ''' </summary>
    Public Sub LTS_ViewButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_LTS_ViewButton.Click
        If TSB_LTS_ViewButton.Text = "Absolute (dBm)" Then
            TSB_LTS_ViewButton.Text = "Relative (dB)"
            LTS_SetView_dB()
        Else
            TSB_LTS_ViewButton.Text = "Absolute (dBm)"
            LTS_SetView_dBm()
        End If
    End Sub

    ''' <summary>
    ''' Both report entry points only show an information message, and the print parameters are
    ''' ignored.
    ''' </summary>
    Public Sub LTS_PrintPreview()
        MessageBox.Show("Loss Test Set reports are not available in this version.", My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub LTS_Print(Optional ByVal DifferentSettings As Boolean = False, Optional ByVal PrintSettings As PrinterSettings = Nothing)
        MessageBox.Show("Loss Test Set reports are not available in this version.", My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Exports the files selected in ListView_FileList, whose item Name holds the full path, to one
    ''' CSV file. Each file is loaded through the LTS class, and its measurements are written
    ''' grouped by wavelength in the order 850, 1300, 1310, 1490, 1550, 1625; a measurement at any
    ''' other wavelength is not exported.
    ''' </summary>
    Private Sub LTS_ExportCSV()
        Dim FileList As New List(Of String)
        If ListView_FileList.SelectedItems.Count = 0 Then
            MessageBox.Show(My.Resources.str_No_file_selected___, My.Resources.str_Warning)
            Exit Sub
        End If
        For Each ListViewItem As ListViewItem In ListView_FileList.SelectedItems
            FileList.Add(ListViewItem.Name)
        Next

        SaveFileDialog1.Filter = "CSV File|*.csv"
        SaveFileDialog1.InitialDirectory = My.Settings.FileDirectory

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim writer As StreamWriter = Nothing
            Try
                writer = My.Computer.FileSystem.OpenTextFileWriter(SaveFileDialog1.FileName, False)
                ' The header's wavelength, absolute, relative and reference columns match the
                ' fields written for each measurement below.
                writer.WriteLine(My.Resources.str_Filename & "," & My.Resources.str_Test_Date & "," & My.Resources.str_Wavelength & ",Absolute(dBm),Relative(dB),Reference(dBm)")
                For Each FilePath As String In FileList
                    Dim fileName As String = IO.Path.GetFileName(FilePath)
                    Dim dateTested As String = ""
                    Dim value As String = ""
                    Dim relative As String = ""
                    Dim reference As String = ""
                    Dim ltsFile As New LTS(False)
                    ltsFile.loadFile(FilePath)
                    dateTested = ltsFile.HeaderInfo.TestDate

                    Dim wl As Integer
                    ' i selects one of the six wavelengths in turn, and the inner loop scans every
                    ' measurement for each of them, so each file's list is scanned six times.
                    For i As Integer = 0 To 5 Step +1
                        If i = 0 Then
                            wl = 850
                        End If
                        If i = 1 Then
                            wl = 1300
                        End If
                        If i = 2 Then
                            wl = 1310
                        End If
                        If i = 3 Then
                            wl = 1490
                        End If
                        If i = 4 Then
                            wl = 1550
                        End If
                        If i = 5 Then
                            wl = 1625
                        End If
                        For Each reading As LTS.LTS_Row In ltsFile.measurements
                            If reading.wavelength = wl Then
                                ' Units are appended without a space, and only the relative value
                                ' is fixed to three decimals, for example "-2.340dB"; the absolute
                                ' and reference values use the default ToString.
                                value = reading.value.ToString & "dBm"
                                relative = reading.relative.ToString("F3") & "dB"
                                reference = reading.reference.ToString & "dBm"
                                writer.WriteLine(fileName & "," & dateTested & "," & wl.ToString & "nm," & value & "," & relative & "," & reference)
                            End If
                        Next
                    Next
                Next
                writer.Close()
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                If writer IsNot Nothing Then writer.Close()
            End Try
        End If

    End Sub

    Public Sub CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
    End Sub

    ''' <summary>
    ''' Rebuilds the main menu with only File (Open, Print, Print Preview, Exit) and Help entries
    ''' and tints the form light cyan. Because the menus are cleared first, repeated calls do not
    ''' duplicate entries.
    ''' </summary>
    Public Sub Scope_DrawMenuBar()
        MainMenu.Items.Clear()

        Menu_File.DropDownItems.Clear()
        Menu_File.DropDownItems.Add(Menu_File_Open)
        Menu_File.DropDownItems.Add(New ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_Print)
        Menu_File.DropDownItems.Add(Menu_File_PrintPreview)
        Menu_File.DropDownItems.Add(New ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_Exit)
        MainMenu.Items.Add(Menu_File)

        Menu_Help.DropDownItems.Clear()
        Menu_Help.DropDownItems.Add(Menu_Help_Help)
        Menu_Help.DropDownItems.Add(Menu_Help_About)
        MainMenu.Items.Add(Menu_Help)

        BackColor = Color.LightCyan
    End Sub

    ''' <summary>
    ''' Appends the open, print and print preview buttons to MainToolStrip without clearing it
    ''' first, unlike Scope_DrawMenuBar.
    ''' </summary>
    Public Sub Scope_DrawToolBar()
        MainToolStrip.Items.Add(TSB_Open)
        MainToolStrip.Items.Add(TSB_Print)
        MainToolStrip.Items.Add(TSB_PrintPreview)
    End Sub

    ''' <summary>
    ''' Shows details of the scope image file whose path is held in the clicked PictureBox's Tag:
    ''' its path, creation time and size in bytes, followed by usage help. The check compares exact
    ''' types, so a control derived from PictureBox is ignored.
    ''' </summary>
    Public Sub ScopeDynamicPictureBox_Click(ByVal sender As Object, ByVal e As EventArgs)
        If sender.GetType Is GetType(PictureBox) Then
            Dim pic As PictureBox = sender
            Dim fi As FileInfo = New FileInfo(pic.Tag.ToString())
            MessageBox.Show("Path: " & pic.Tag.ToString() & vbCrLf &
                            "Date: " & File.GetCreationTime(pic.Tag.ToString()).ToString() & vbCrLf &
                            "Size: " & fi.Length.ToString & " bytes" & vbCrLf & vbCrLf &
                            "To associate a scope image with an OTDR trace file please load a trace in the OTDR instrument tab and click the scope image box in the lower right hand corner." & vbCrLf & vbCrLf &
                            "To download scope files from a connected instrument please select File>CopyPC on the instrument. The scope files " &
                            "will be saved to the directory of the file/folder selected in the file list.", "File Details", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

     End Sub


End Class
