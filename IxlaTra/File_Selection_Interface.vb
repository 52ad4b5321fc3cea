Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports System.Text
Imports System.IO.Ports

''' <summary>
''' Windows form that handshakes with an instrument over the main form's serial port, reads its
''' projects and files into collections keyed by GUID, and lists them so the user can check files
''' before opening the transfer form.
''' </summary>
Public Class File_Selection_Interface
    ''' <summary>
    ''' Orders list view rows by the text of one sub-item column, so numbers and dates sort as text:
    ''' "10" comes before "9".
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        ''' <summary>
        ''' Index of the sub-item compared; 0 is the item's own text.
        ''' </summary>
        Private column As Integer = 0
        Public Sub New()
        End Sub
        Public Sub New(ByVal _column As Integer)
            column = _column
        End Sub
        ''' <summary>
        ''' Culture-sensitive String.Compare gives ascending order only; a column index beyond an
        ''' item's sub-items throws.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return [String].Compare(CType(x, ListViewItem).SubItems(column).Text, CType(y, ListViewItem).SubItems(column).Text)
        End Function
    End Class

    ''' <summary>
    ''' Project settings read from the instrument. Each Raw structure keeps the numbers as received,
    ''' and the string fields beside it hold the display text that ProcessRaw builds from them. The
    ''' class is written to and read from XML by Save and Load.
    ''' </summary>
    <Serializable()> _
    Public Class InstrumentProject
        Public Structure LossRawStruct
            Dim Offset() As UInt16
            Dim Mode As Byte
        End Structure

        ''' <summary>
        ''' Display form of LossRawStruct; nothing in this class fills it from the raw values.
        ''' </summary>
        Public Structure LossStruct
            Dim Offset() As String
            Dim Mode As String
        End Structure

        Public Structure ParameterRawStruct
            Dim Averages As UInt16
            Dim PulseWidth As UInt16
            Dim Wavelength As UInt16
            Dim Range As UInt16
            Dim UnitOfMeasure As UInt16
            Dim EventSensitivity As UInt16
            Dim LossMeasurement As LossRawStruct
        End Structure
        Public Structure ParameterStruct
            Dim Raw As ParameterRawStruct
            Dim Averages As String
            Dim PulseWidth As String
            Dim Wavelength As String
            Dim Range As String
            Dim UnitOfMeasure As String
            Dim EventSensitivity As String
            Dim LossMeasurement As LossStruct
        End Structure

        Public Structure ThresholdsRawStruct
            Dim LossThreshold As UInt16
            Dim ReflectivityThreshold As UInt16
            Dim EOFLossThreshold As UInt16
            Dim LinkLossThreshold As UInt16
            Dim SystemORLThreshold As UInt16
        End Structure
        Public Structure ThresholdStruct
            Dim Raw As ThresholdsRawStruct
            Dim LossThreshold As String
            Dim ReflectivityThreshold As String
            Dim EOFLossThreshold As String
            Dim LinkLossThreshold As String
            Dim SystemORLThreshold As String
        End Structure

        Public Structure NotesStruct
            Dim OperatorName As String
            Dim CustomerName As String
            Dim DateString As String
            Dim LocationFrom As String
            Dim LocationTo As String
        End Structure
        ''' <summary>
        ''' Per-laser tables with four slots each; Parameters.Raw.Wavelength picks an entry of
        ''' Wavelength in ProcessRaw.
        ''' </summary>
        Public Structure LaserStruct
            Dim Wavelength() As UInt16
            Dim IOR() As UInt16
        End Structure
        Public GUID As UInt32
        Public Address As UInt32
        Public Name As String
        Public Parameters As ParameterStruct
        Public Thresholds As ThresholdStruct
        Public Notes As NotesStruct
        Public Lasers As LaserStruct
        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor to create instances when loading.
        ''' Both constructors size the four-slot arrays, because Copy, ProcessRaw and
        ''' Packet.ReadU16Array index slots 0 to 3 without resizing.
        ''' </summary>
        Public Sub New()
            GUID = 0
            Address = 0
            Name = ""
            Array.Resize(Lasers.IOR, 4)
            Array.Resize(Lasers.Wavelength, 4)
            Array.Resize(Parameters.Raw.LossMeasurement.Offset, 4)
            Array.Resize(Parameters.LossMeasurement.Offset, 4)
        End Sub
        ''' <summary>
        ''' Used for the "[DEFAULT]" entry with address and GUID 0.
        ''' </summary>
        Public Sub New(ByVal _Address As UInt32, ByVal _GUID As UInt32, ByVal _Name As String)
            GUID = _GUID
            Address = _Address
            Name = _Name
            Array.Resize(Lasers.IOR, 4)
            Array.Resize(Lasers.Wavelength, 4)
            Array.Resize(Parameters.Raw.LossMeasurement.Offset, 4)
            Array.Resize(Parameters.LossMeasurement.Offset, 4)
        End Sub

        ''' <summary>
        ''' Copies every field of p into this instance. Assigning LossMeasurement copies the
        ''' structure, but its Offset array is a reference type, so both instances then share one
        ''' array. The Lasers arrays of p need at least four slots or indexing throws.
        ''' </summary>
        Public Sub Copy(ByRef p As InstrumentProject)
            Me.Address = p.Address
            Me.GUID = p.GUID

            Me.Lasers.IOR(0) = p.Lasers.IOR(0)
            Me.Lasers.IOR(1) = p.Lasers.IOR(1)
            Me.Lasers.IOR(2) = p.Lasers.IOR(2)
            Me.Lasers.IOR(3) = p.Lasers.IOR(3)

            Me.Lasers.Wavelength(0) = p.Lasers.Wavelength(0)
            Me.Lasers.Wavelength(1) = p.Lasers.Wavelength(1)
            Me.Lasers.Wavelength(2) = p.Lasers.Wavelength(2)
            Me.Lasers.Wavelength(3) = p.Lasers.Wavelength(3)

            Me.Name = p.Name

            Me.Notes.CustomerName = p.Notes.CustomerName
            Me.Notes.DateString = p.Notes.DateString
            Me.Notes.LocationFrom = p.Notes.LocationFrom
            Me.Notes.LocationTo = p.Notes.LocationTo
            Me.Notes.OperatorName = p.Notes.OperatorName

            Me.Parameters.Averages = p.Parameters.Averages
            Me.Parameters.EventSensitivity = p.Parameters.EventSensitivity
            Me.Parameters.LossMeasurement = p.Parameters.LossMeasurement
            Me.Parameters.PulseWidth = p.Parameters.PulseWidth
            Me.Parameters.Range = p.Parameters.Range
            Me.Parameters.Raw.Averages = p.Parameters.Raw.Averages
            Me.Parameters.Raw.EventSensitivity = p.Parameters.Raw.EventSensitivity
            Me.Parameters.Raw.LossMeasurement = p.Parameters.Raw.LossMeasurement
            Me.Parameters.Raw.PulseWidth = p.Parameters.Raw.PulseWidth
            Me.Parameters.Raw.Range = p.Parameters.Raw.Range
            Me.Parameters.Raw.UnitOfMeasure = p.Parameters.Raw.UnitOfMeasure
            Me.Parameters.Raw.Wavelength = p.Parameters.Raw.Wavelength
            Me.Parameters.UnitOfMeasure = p.Parameters.UnitOfMeasure
            Me.Parameters.Wavelength = p.Parameters.Wavelength

            Me.Thresholds.EOFLossThreshold = p.Thresholds.EOFLossThreshold
            Me.Thresholds.LinkLossThreshold = p.Thresholds.LinkLossThreshold
            Me.Thresholds.LossThreshold = p.Thresholds.LossThreshold
            Me.Thresholds.Raw.EOFLossThreshold = p.Thresholds.Raw.EOFLossThreshold
            Me.Thresholds.Raw.LinkLossThreshold = p.Thresholds.Raw.LinkLossThreshold
            Me.Thresholds.Raw.LossThreshold = p.Thresholds.Raw.LossThreshold
            Me.Thresholds.Raw.ReflectivityThreshold = p.Thresholds.Raw.ReflectivityThreshold
            Me.Thresholds.Raw.SystemORLThreshold = p.Thresholds.Raw.SystemORLThreshold
            Me.Thresholds.ReflectivityThreshold = p.Thresholds.ReflectivityThreshold
            Me.Thresholds.SystemORLThreshold = p.Thresholds.SystemORLThreshold

        End Sub

        ''' <summary>
        ''' Serializes the whole instance, display strings included, creating the folder first;
        ''' FileMode.Create replaces an existing file. Exceptions go to the caller.
        ''' </summary>
        Public Sub Save(ByVal path As String)
            Dim serializer As New XmlSerializer(GetType(InstrumentProject))
            Dim DirectoryName As String = System.IO.Path.GetDirectoryName(path)
            If Not System.IO.Directory.Exists(DirectoryName) Then
                System.IO.Directory.CreateDirectory(DirectoryName)
            End If
            Try
                Using Stream As New System.IO.FileStream(path, FileMode.Create)
                    serializer.Serialize(Stream, Me)
                    Stream.Close()
                End Using
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' An object cannot replace itself, so the file is deserialized into a temporary instance
        ''' and copied in. ProcessRaw then rebuilds the display strings from the raw values. A
        ''' missing file throws from FileMode.Open.
        ''' </summary>
        Public Sub Load(ByVal path As String)
            Dim deserializer As New XmlSerializer(GetType(InstrumentProject))
            Using Stream As New FileStream(path, FileMode.Open)
                Dim temp As InstrumentProject = CType(deserializer.Deserialize(Stream), InstrumentProject)
                Me.Copy(temp)
                Stream.Close()
            End Using
            Me.ProcessRaw()
        End Sub

        ''' <summary>
        ''' Each conversion that can fail falls back to "?" on its own, so one bad value does not
        ''' stop the others.
        ''' </summary>
        Public Sub ProcessRaw()
            Try
                Me.Parameters.Averages = Me.Parameters.Raw.Averages.ToString
            Catch ex As Exception
                Me.Parameters.Averages = "?"
            End Try

            Try
                Me.Parameters.PulseWidth = Me.Parameters.Raw.PulseWidth.ToString + " ns"
            Catch ex As Exception
                Me.Parameters.PulseWidth = "?"
            End Try

            Try
                ' Raw.Wavelength is an index, not a wavelength: index 1 with Lasers.Wavelength(1)
                ' = 1550 gives "1550 nm", while index 4 or more throws and gives "?".
                Me.Parameters.Wavelength = Me.Lasers.Wavelength(Me.Parameters.Raw.Wavelength).ToString + " nm"
            Catch ex As Exception
                Me.Parameters.Wavelength = "?"
            End Try

            ' Codes 0, 1 and 2 map to unit suffixes with a leading space; any other code shows
            ' "?".
            If Me.Parameters.Raw.UnitOfMeasure = 0 Then
                Me.Parameters.UnitOfMeasure = " Km"
            ElseIf Me.Parameters.Raw.UnitOfMeasure = 1 Then
                Me.Parameters.UnitOfMeasure = " Kf"
            ElseIf Me.Parameters.Raw.UnitOfMeasure = 2 Then
                Me.Parameters.UnitOfMeasure = " Mi"
            Else
                Me.Parameters.UnitOfMeasure = "?"
            End If

            ' Only the listed codes are recognised, and both 255 and 256 display as "256 Km"; any
            ' other value shows "?".
            If Me.Parameters.Raw.Range = 1 Then
                Me.Parameters.Range = "1 Km"
            ElseIf Me.Parameters.Raw.Range = 4 Then
                Me.Parameters.Range = "4 Km"
            ElseIf Me.Parameters.Raw.Range = 16 Then
                Me.Parameters.Range = "16 Km"
            ElseIf Me.Parameters.Raw.Range = 64 Then
                Me.Parameters.Range = "64 Km"
            ElseIf Me.Parameters.Raw.Range = 128 Then
                Me.Parameters.Range = "128 Km"
            ElseIf Me.Parameters.Raw.Range = 255 Then
                Me.Parameters.Range = "256 Km"
            ElseIf Me.Parameters.Raw.Range = 256 Then
                Me.Parameters.Range = "256 Km"
            Else
                Me.Parameters.Range = "?"
            End If
            Try

                ' Raw thresholds are thousandths of a dB. A raw 350 becomes 0.35 and is shown as
                ' "0.35 dB", with the current culture's decimal separator.
                Me.Thresholds.LossThreshold = (Me.Thresholds.Raw.LossThreshold / 1000).ToString("f2") + " dB"
            Catch ex As Exception
                Me.Thresholds.LossThreshold = "?"
            End Try

            Try
                Me.Thresholds.ReflectivityThreshold = (Me.Thresholds.Raw.ReflectivityThreshold / 1000).ToString("f2") + " dB"
            Catch ex As Exception
                Me.Thresholds.ReflectivityThreshold = "?"
            End Try

            Try
                Me.Thresholds.EOFLossThreshold = (Me.Thresholds.Raw.EOFLossThreshold / 1000).ToString("f2") + " dB"
            Catch ex As Exception
                Me.Thresholds.EOFLossThreshold = "?"
            End Try

            Try
                Me.Thresholds.LinkLossThreshold = (Me.Thresholds.Raw.LinkLossThreshold / 1000).ToString("f2") + " dB"
            Catch ex As Exception
                Me.Thresholds.LinkLossThreshold = "?"
            End Try

            Try
                Me.Thresholds.SystemORLThreshold = (Me.Thresholds.Raw.SystemORLThreshold / 1000).ToString("f2") + " dB"
            Catch ex As Exception
                Me.Thresholds.SystemORLThreshold = "?"
            End Try
        End Sub


    End Class
    ''' <summary>
    ''' One entry of the instrument's file list. The identity and metadata come from the listing,
    ''' Data is filled only by Download, and LongName only by GetLongName after that.
    ''' </summary>
    Public Class InstrumentFile
        Public GUID As UInt32
        ''' <summary>
        ''' Matches an InstrumentProject.GUID; GetProjectNameFromGUID turns it into Project.
        ''' </summary>
        Public ProjectGUID As UInt32
        Public Address As UInt32
        Public Name As String
        Public LongName As String
        Public Type As String
        Public DateStamp As Date
        Public Project As String
        Public Data() As Byte
        Public Sub New()
            GUID = 0
            Address = 0
            Name = ""
            LongName = ""
            Type = ""
            DateStamp = New Date(2000, 1, 1, 0, 0, 0)
        End Sub
        Public Sub New(ByVal _Address As UInt32, ByVal _GUID As UInt32, ByVal _Name As String, ByVal _Type As String, _
                       ByVal _DateStamp As Date, ByVal _ProjectGUID As UInt32)
            GUID = _GUID
            Address = _Address
            Name = _Name
            Type = _Type
            DateStamp = _DateStamp
            ProjectGUID = _ProjectGUID
            Project = ""
        End Sub

        ''' <summary>
        ''' Opens the port itself, so the port must be closed beforehand. It sends "H", waits, then
        ''' sends Address as four bytes, most significant first. It reads a 4-byte big-endian length
        ''' and then that many bytes. Neither read has a timeout, so a silent instrument blocks
        ''' here. The Finally block closes the port on every path.
        ''' </summary>
        Public Sub Download(ByRef port As IO.Ports.SerialPort, Optional ByRef progressBar As ProgressBar = Nothing)
            Dim p As New Packet(4)

            port.Open()
            Try
                Thread.Sleep(100)

                port.Write({AscW("H")}, 0, 1)
                Thread.Sleep(100)

                ' Address &H00012345 goes out as 00, 01, 23, 45.
                port.Write({(Me.Address >> 24) And 255}, 0, 1)
                port.Write({(Me.Address >> 16) And 255}, 0, 1)
                port.Write({(Me.Address >> 8) And 255}, 0, 1)
                port.Write({(Me.Address) And 255}, 0, 1)

                p.Read(port)
                Dim l As UInt32 = p.ReadU32

                ' A length of zero leaves Data as it was; otherwise Data is resized to exactly the
                ' received length.
                If l <> 0 Then
                    p = New Packet(l)
                    p.Read(port, progressBar)
                    Thread.Sleep(100)
                    Array.Resize(Me.Data, p.data.Length)
                    Array.Copy(p.data, Me.Data, p.data.Length)
                    port.Close()
                End If
            Finally
                If port.IsOpen Then port.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Writes Data into folder path under Name and returns "" on success or an error message
        ''' otherwise. It first rejects any Name whose full path falls outside path, such as one
        ''' starting with "..\", then creates the folder and picks a name that is not yet taken.
        ''' </summary>
        Public Function Save(path As String) As String
            Dim fn As String = path + "\" + Me.Name
            Dim fn_noext As String = System.IO.Path.GetFileNameWithoutExtension(fn)
            Dim extension As String = System.IO.Path.GetExtension(fn)
            Try
                Dim baseFull As String = System.IO.Path.GetFullPath(path + "\")
                Dim fnFull As String = System.IO.Path.GetFullPath(fn)
                If Not fnFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                    Return "Invalid file name: " + Me.Name
                End If
            Catch ex As Exception
                Return ex.Message
            End Try
            Try
                If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(fn)) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fn))
                End If
            Catch ex As Exception
                Return ex.Message
            End Try

            ' Existing files are not overwritten: if "trace.dat" exists, it tries "trace_2.dat",
            ' then "trace_3.dat", and so on.
            Dim n As Integer = 2
            While System.IO.File.Exists(fn)
                fn = path + "\" + fn_noext + "_" + n.ToString + extension
                n = n + 1
            End While
            Try
                System.IO.File.WriteAllBytes(fn, Me.Data)
            Catch ex As Exception
                Return ex.Message
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Scans Data for the ASCII marker "TREND2". The first occurrence is skipped. At the
        ''' second, it reads up to 33 bytes starting one byte past the marker (i + 7), stopping at a
        ''' NUL or the end of Data. It returns False when fewer than two markers exist.
        ''' </summary>
        Public Function GetLongName() As Boolean
            Dim found1 As Boolean = False
            ' Holds 33 characters (0 to 32). Unfilled slots stay NUL and are removed by Replace
            ' before Trim.
            Dim tmpName(32) As Char
            For i As Integer = 0 To Me.Data.Length - 7
                If Me.Data(i) = AscW("T") And Me.Data(i + 1) = AscW("R") And Me.Data(i + 2) = AscW("E") And Me.Data(i + 3) = AscW("N") And _
                    Me.Data(i + 4) = AscW("D") And Me.Data(i + 5) = AscW("2") Then
                    If found1 = False Then
                        found1 = True
                    Else
                        For j As Integer = 0 To 32
                            If i + 7 + j >= Me.Data.Length Then Exit For
                            Dim c As Char = ChrW(Me.Data(i + 7 + j))
                            If c = vbNullChar Then
                                Exit For
                            Else
                                tmpName(j) = c
                            End If
                        Next
                        Try
                            Me.LongName = New String(tmpName)
                            Me.LongName = Me.LongName.Replace(vbNullChar, "")
                            Me.LongName = Me.LongName.Trim
                            Return True
                        Catch ex As Exception
                            Return False
                        End Try
                    End If
                End If
            Next
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Fixed-length reply buffer. Read fills it from the serial port, then the Read* helpers decode
    ''' it front to back through the shared readPointer. Fields must be read in the order the
    ''' instrument sends them, and multi-byte numbers are big-endian.
    ''' </summary>
    Public Class Packet
        Public lengthInBytes As Integer
        Public data() As Byte
        Private readPointer As Integer

        ''' <summary>Reply lengths in bytes of the 7000A commands.</summary>
        Public Enum CV7000A_Comm_Array As Integer
            BATTERY_LEVEL_CMD = 2
        End Enum

        ''' <summary>
        ''' readPointer never rewinds, so each reply gets a new Packet.
        ''' </summary>
        Public Sub New(ByVal byteLength As Integer)
            lengthInBytes = byteLength
            readPointer = 0
            Array.Resize(data, byteLength)
        End Sub

        ''' <summary>
        ''' Loops until lengthInBytes bytes have arrived. A timeout of 0 waits forever. Any other
        ''' value is an inactivity limit that restarts whenever bytes arrive, so a slow but steady
        ''' transfer does not fail. It returns False on timeout, leaving data partly filled.
        ''' </summary>
        Public Function Read(ByRef sp As IO.Ports.SerialPort, Optional ByRef pbar As ProgressBar = Nothing, _
                             Optional ByVal timeoutInMilliseconds As Integer = 0) As Boolean
            Dim bytesRead As Integer = 0
            Dim available As Integer
            Dim timeout As Date = Date.MinValue
            If timeoutInMilliseconds <> 0 Then
                timeout = Now.AddMilliseconds(timeoutInMilliseconds)
            End If
            If pbar IsNot Nothing Then
                pbar.Maximum = lengthInBytes
                pbar.Value = 0
                pbar.Refresh()
            End If
            Do While bytesRead < lengthInBytes
                available = sp.BytesToRead
                If sp.BytesToRead > 0 Then
                    ' Takes only the bytes still needed; any extra bytes stay in the port buffer
                    ' for the next read.
                    If bytesRead + available > lengthInBytes Then
                        sp.Read(data, bytesRead, lengthInBytes - bytesRead)
                        bytesRead = lengthInBytes
                    Else
                        sp.Read(data, bytesRead, available)
                        bytesRead = bytesRead + available
                    End If
                    If pbar IsNot Nothing Then
                        pbar.Value = bytesRead
                        pbar.Refresh()
                    End If
                    If timeoutInMilliseconds <> 0 Then
                        timeout = Now.AddMilliseconds(timeoutInMilliseconds)
                    End If
                End If
                If timeout <> Date.MinValue AndAlso Now > timeout Then
                    Return False
                End If
            Loop
            If pbar IsNot Nothing Then
                pbar.Value = pbar.Maximum
                pbar.Refresh()
            End If
            Return True
        End Function

        ''' <summary>
        ''' There is no bounds check, so reading past the end throws IndexOutOfRangeException.
        ''' </summary>
        Public Function ReadByte() As Byte
            readPointer += 1
            Return data(readPointer - 1)
        End Function

        Public Sub ReadByteArray(ByRef arr() As Byte, ByVal length As Integer)
            Array.Copy(data, readPointer, arr, 0, length)
            readPointer += length
        End Sub

        ''' <summary>
        ''' Cuts d at its first zero byte. Because d is ByRef, the caller's array shrinks. The
        ''' return value is always Nothing and is not used.
        ''' </summary>
        Private Function TrimCharArray(ByRef d() As Byte) As Object
            For i As Integer = 0 To d.Length - 1
                If d(i) = 0 Then
                    Array.Resize(d, i)
                    Exit For
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Consumes exactly length bytes even when the text is shorter, so the fields after it stay
        ''' aligned. For example, "ABC" followed by 14 zero bytes read with ReadString(17) gives
        ''' "ABC" and advances 17.
        ''' </summary>
        Public Function ReadString(ByVal length As Integer) As String
            Dim s(length - 1) As Byte
            ReadByteArray(s, length)
            TrimCharArray(s)
            Return System.Text.Encoding.ASCII.GetString(s).Trim
        End Function

        ''' <summary>
        ''' Bytes 01 2C give 1 * 256 + 44 = 300.
        ''' </summary>
        Public Function ReadU16() As UInt16
            Dim value As UInt16 = (CUShort(data(readPointer)) << 8) Or data(readPointer + 1)
            readPointer += 2
            Return value
        End Function

        Public Sub ReadU16Array(ByRef arr() As UInt16, ByVal length As Integer)
            For i As Integer = 0 To length - 1
                arr(i) = ReadU16()
            Next
        End Sub

        ''' <summary>
        ''' The shifts run on UInteger so the top byte cannot overflow; bytes 00 00 01 00 give 256.
        ''' </summary>
        Public Function ReadU32() As UInt32
            Dim value As UInt32 = (((CUInt(data(readPointer)) << 8 Or data(readPointer + 1)) << 8 Or data(readPointer + 2)) << 8) Or data(readPointer + 3)
            readPointer += 4
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Keyed by GUID as text, plus the "[DEFAULT]" entry. The field is public so the transfer form
    ''' receives the same collection.
    ''' </summary>
    Public Projects As New Collection
    ''' <summary>
    ''' Keyed by GUID as text; rows find their file through the GUID stored in Tag.
    ''' </summary>
    Private Files As New Collection
    ''' <summary>
    ''' Set only by the folder dialog; the text box starts from the saved setting.
    ''' </summary>
    Private Path As String

    ''' <summary>
    ''' Runs the whole instrument conversation once the form is showing. The connection manager
    ''' thread is paused so this form alone uses the port until FormClosed resumes it. Any failing
    ''' step closes the form. Get_Projects must run before Get_Files, because file rows look up
    ''' project names in Projects.
    ''' </summary>
    Private Sub Init()
        If My.Forms.frmMain.ConnectionManagerThread IsNot Nothing Then
            My.Forms.frmMain.ConnectionManagerThread.Suspend()
        End If
        If (Not My.Forms.frmMain.SerialPort1.IsOpen) Then
            Me.Close()
            Return
        End If
        If Not Connect() Then
            Me.Close()
            Return
        End If
        If Not Get_Projects() Then
            Me.Close()
            Return
        End If

        If Not Get_Files() Then
            Me.Close()
            Return
        End If
        Me.TextBox_FileTransfer_SavePath.Text = My.Settings.FileDirectory
        Me.Label1.Text = My.Resources.str_1__Select_files_to_copy_to_PC
        Me.TabControl1.Enabled = True
        Me.Button_SelectFolder.Enabled = True
        Me.Button_TransferFiles.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Sends &amp;HF3 every 250 ms. A reply other than "K" is discarded and the send repeats; no
    ''' reply within a second returns False. After "K" it waits and discards everything else that
    ''' arrived, so the next command's echo is the first byte read.
    ''' </summary>
    Private Function Connect() As Boolean
        Dim ack As Byte
        Do
            Thread.Sleep(250)
            My.Forms.frmMain.SerialPort1.Write({&HF3}, 0, 1)
            ' An instrument that gives no answer within a second is not there.
            Dim timeout As Date = Now.AddMilliseconds(1000)
            Do Until My.Forms.frmMain.SerialPort1.BytesToRead > 0
                If Now > timeout Then Return False
            Loop
            ack = My.Forms.frmMain.SerialPort1.ReadByte
            If (ack = AscW("K")) Then Exit Do
            My.Forms.frmMain.SerialPort1.ReadExisting()

        Loop
        Thread.Sleep(250)

        My.Forms.frmMain.SerialPort1.ReadExisting()
        Return True
    End Function

    ''' <summary>
    ''' Sends "G" and pumps messages until a reply byte arrives; that byte must echo "G". Then it
    ''' reads 46-byte records until the end marker, adding one row per record.
    ''' </summary>
    Private Function Get_Files() As Boolean
        Dim Addr As UInt32, Gguid As UInt32, pGUID As UInt32
        Dim name As String = ""
        Dim type As String = ""
        Dim date_built As Date

        Files.Clear()
        ListView_FileTransfer_FilesOnInstrument.Items.Clear()
        My.Forms.frmMain.SerialPort1.ReadExisting()
        My.Forms.frmMain.SerialPort1.Write({AscW("G")}, 0, 1)
        ' BytesToRead is an Integer used as a condition, so any nonzero count ends the wait. There
        ' is no timeout here.
        Do Until My.Forms.frmMain.SerialPort1.BytesToRead
            My.Application.DoEvents()
        Loop

        If CByte(My.Forms.frmMain.SerialPort1.ReadByte) <> AscW("G") Then
            Return False
        End If

        Do While ReadFileFromInstrument(Addr, Gguid, name, type, pGUID, date_built)
            name = name.Trim
            Dim p As New InstrumentFile(Addr, Gguid, name, type, date_built, pGUID)
            ' Collection.Add throws on a key that already exists, and the exception is swallowed.
            ' For a duplicate GUID, the first file stays in Files while every record still gets a
            ' row, and GetFileFromListViewItem returns the first.
            Try
                Files.Add(p, p.GUID)
            Catch ex As Exception
            End Try

            Dim l As New ListViewItem
            p.Project = GetProjectNameFromGUID(p.ProjectGUID, Projects)
            ' Tag links the row back to Files. The column order is blank checkbox, type, project,
            ' name, date; the select handlers read columns 1, 2 and 4 by index.
            l.Tag = p.GUID
            l.Text = ""
            l.SubItems.Add(p.Type)
            l.SubItems.Add(p.Project)
            l.SubItems.Add(p.Name)
            l.SubItems.Add(p.DateStamp.ToString)
            ListView_FileTransfer_FilesOnInstrument.Items.Add(l)
            Me.Refresh()
        Loop
        Return True
    End Function

    ''' <summary>
    ''' A record is 46 bytes: address, GUID and project GUID of 4 bytes each, a 16-byte name, an
    ''' 8-byte type, then day, month, year, hour and minute as U16. An all-ones GUID or address ends
    ''' the list, and the rest of that record is ignored.
    ''' </summary>
    Private Function ReadFileFromInstrument(ByRef Addr As UInt32, ByRef GUID As UInt32, ByRef name As String, _
                                            ByRef Type As String, ByRef pGUID As UInt32, ByRef _date As Date) As Boolean

        ' n_b has 17 slots but only 16 are filled, so the last stays zero and the terminator scan
        ' always succeeds, giving at most 16 characters; t_b works the same way with 9 slots and 8
        ' bytes.
        Dim n_b(16) As Byte
        Dim t_b(8) As Byte
        Dim mday, mmonth, myear, mhour, mminute As UInt16
        Dim p As Object = New Packet(46)

        p.Read(My.Forms.frmMain.SerialPort1)

        Addr = p.ReadU32
        GUID = p.ReadU32
        If (GUID = &HFFFFFFFFL) Or (Addr = &HFFFFFFFFL) Then
            Return False
        End If
        pGUID = p.ReadU32
        p.ReadByteArray(n_b, 16)
        p.ReadByteArray(t_b, 8)
        mday = p.ReadU16
        mmonth = p.ReadU16
        myear = p.ReadU16
        mhour = p.ReadU16
        mminute = p.ReadU16
        Try
            ' Impossible values such as month 0 make the constructor throw, and the current time
            ' is used instead.
            _date = New Date(myear, mmonth, mday, mhour, mminute, 0)
        Catch ex As Exception
            _date = Now()
        End Try

        For i As Integer = 0 To 16
            If n_b(i) = 0 Then
                Array.Resize(n_b, i)
                Exit For
            End If
        Next
        name = System.Text.ASCIIEncoding.ASCII.GetString(n_b)

        For i As Integer = 0 To 8
            If t_b(i) = 0 Then
                Array.Resize(t_b, i)
                Exit For
            End If
        Next
        Type = System.Text.ASCIIEncoding.ASCII.GetString(t_b)
        Return True
    End Function

    ''' <summary>
    ''' Starts with a "[DEFAULT]" project with GUID 0, which catches files whose project GUID
    ''' matches nothing. It sends "F", checks the echo, then reads 197-byte records until the end
    ''' marker or a second of silence.
    ''' </summary>
    Private Function Get_Projects() As Boolean
        Projects.Clear()
        Projects.Add(New File_Selection_Interface.InstrumentProject(0, 0, "[DEFAULT]"), "[DEFAULT]")
        My.Forms.frmMain.SerialPort1.ReadExisting()
        My.Forms.frmMain.SerialPort1.Write({AscW("F")}, 0, 1)
        Do Until My.Forms.frmMain.SerialPort1.BytesToRead
            My.Application.DoEvents()
        Loop
        If CByte(My.Forms.frmMain.SerialPort1.ReadByte) <> AscW("F") Then
            Return False
        End If
        Do
            Dim p As New File_Selection_Interface.InstrumentProject
            If Not ReadProjectFromInstrument(p) Then
                Exit Do
            End If
            Try
                ' A duplicate GUID is dropped and the first project with it is kept.
                Projects.Add(p, p.GUID)
            Catch ex As Exception
            End Try
        Loop
        ' Built from Projects, so "[DEFAULT]" is listed too; only the name column is filled.
        Me.ListView_FileTransfer_ProjectsOnInstrument.Items.Clear()
        For Each p As InstrumentProject In Projects
            Dim l As New ListViewItem
            l.Text = ""
            l.SubItems.Add(p.Name)
            l.SubItems.Add("")
            l.SubItems.Add("")
            l.SubItems.Add("")
            Me.ListView_FileTransfer_ProjectsOnInstrument.Items.Add(l)
        Next
        Return True
    End Function

    ''' <summary>
    ''' A record is 197 bytes: 4 + 4 address and GUID, a 17-byte name, six U16 parameters (12),
    ''' three four-slot U16 tables for wavelengths, IOR and loss offsets (24), one mode byte, five
    ''' 25-byte notes (125) and five U16 thresholds (10). A timeout is treated like the end marker.
    ''' The Read calls must stay in this order to match the bytes.
    ''' </summary>
    Private Function ReadProjectFromInstrument(ByRef pr As InstrumentProject) As Boolean
        Dim p As New Packet(197)
        If Not p.Read(My.Forms.frmMain.SerialPort1, Nothing, 1000) Then
            Return False
        End If
        pr.Address = p.ReadU32
        pr.GUID = p.ReadU32
        If (pr.GUID = &HFFFFFFFFL) Or (pr.Address = &HFFFFFFFFL) Then
            Return False
        End If

        pr.Name = p.ReadString(17)

        pr.Parameters.Raw.Averages = p.ReadU16
        pr.Parameters.Raw.PulseWidth = p.ReadU16
        pr.Parameters.Raw.Wavelength = p.ReadU16
        pr.Parameters.Raw.Range = p.ReadU16
        pr.Parameters.Raw.UnitOfMeasure = p.ReadU16
        pr.Parameters.Raw.EventSensitivity = p.ReadU16
        p.ReadU16Array(pr.Lasers.Wavelength, 4)
        p.ReadU16Array(pr.Lasers.IOR, 4)
        p.ReadU16Array(pr.Parameters.Raw.LossMeasurement.Offset, 4)
        pr.Parameters.Raw.LossMeasurement.Mode = p.ReadByte

        pr.Notes.CustomerName = p.ReadString(25)
        pr.Notes.OperatorName = p.ReadString(25)
        pr.Notes.DateString = p.ReadString(25)
        pr.Notes.LocationFrom = p.ReadString(25)
        pr.Notes.LocationTo = p.ReadString(25)

        pr.Thresholds.Raw.LossThreshold = p.ReadU16
        pr.Thresholds.Raw.ReflectivityThreshold = p.ReadU16
        pr.Thresholds.Raw.EOFLossThreshold = p.ReadU16
        pr.Thresholds.Raw.LinkLossThreshold = p.ReadU16
        pr.Thresholds.Raw.SystemORLThreshold = p.ReadU16
        ' Builds the display strings from the raw values just read.
        pr.ProcessRaw()
        Return True
    End Function

    ''' <summary>
    ''' Linear search; a GUID matching no project gives "[DEFAULT]".
    ''' </summary>
    Public Shared Function GetProjectNameFromGUID(ByVal GUID As UInt32, ByRef Projects As Collection) As String
        For Each p As File_Selection_Interface.InstrumentProject In Projects
            If (GUID = p.GUID) Then
                Return p.Name
            End If
        Next
        Return "[DEFAULT]"
    End Function

    ''' <summary>
    ''' Compares the row's Tag with each file GUID and returns Nothing when none match.
    ''' </summary>
    Public Function GetFileFromListViewItem(ByRef i As ListViewItem) As InstrumentFile
        For Each p As InstrumentFile In Files
            If (p.GUID = i.Tag) Then
                Return p
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Locks the UI and shows the wait message. Init runs from the timer tick so Load can finish
    ''' and the form can paint before the blocking serial reads start.
    ''' </summary>
    Private Sub File_Transfer_Interface_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Label1.Text = My.Resources.str_Please_wait__reading_data_from_instrument___
        Me.TabControl1.Enabled = False
        Me.TabControl1.SelectedIndex = 1
        Me.Button_SelectFolder.Enabled = False
        Me.Button_TransferFiles.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Writes byte 4 if the port is still open, then resumes the thread paused in Init.
    ''' </summary>
    Private Sub File_Transfer_Interface_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If My.Forms.frmMain.SerialPort1.IsOpen Then My.Forms.frmMain.SerialPort1.Write({4}, 0, 1)
        If My.Forms.frmMain.ConnectionManagerThread IsNot Nothing Then
            My.Forms.frmMain.ConnectionManagerThread.Resume()
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Stopped first so Init runs only once.
        Me.Timer1.Stop()
        Init()
    End Sub

    ''' <summary>
    ''' The check and type columns get fixed widths, and the rest, less 90, is split three ways: a
    ''' width of 600 gives 510, so 170 per column.
    ''' </summary>
    Private Sub TextBox_FileTransfer_SavePath_Resize(sender As Object, e As EventArgs) Handles TextBox_FileTransfer_SavePath.Resize
        Me.ListView_FileTransfer_FilesOnInstrument.Columns(0).Width = 22
        Me.ListView_FileTransfer_FilesOnInstrument.Columns(1).Width = 60
        Dim w = Me.ListView_FileTransfer_FilesOnInstrument.Size.Width - 90
        Me.ListView_FileTransfer_FilesOnInstrument.Columns(2).Width = w / 3
        Me.ListView_FileTransfer_FilesOnInstrument.Columns(3).Width = w / 3
        Me.ListView_FileTransfer_FilesOnInstrument.Columns(4).Width = w / 3
    End Sub

    Private Sub ListView_FileList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListView_FileTransfer_FilesOnInstrument.ColumnClick
        ' Assigning a sorter sorts at once; every click sorts ascending by that column's text.
        Me.ListView_FileTransfer_FilesOnInstrument.ListViewItemSorter = New ListViewItemComparer(e.Column)
    End Sub

    Private Sub Button_SelectFolder_Click(sender As Object, e As EventArgs) Handles Button_SelectFolder.Click
        FolderBrowserDialog1.SelectedPath = My.Settings.FileDirectory
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            Path = FolderBrowserDialog1.SelectedPath
            TextBox_FileTransfer_SavePath.Text = Path
        End If
    End Sub

    Private Sub Button_TransferFiles_Click(sender As Object, e As EventArgs) Handles Button_TransferFiles.Click
        ' The transfer form gets the same Collection object, not a copy.
        File_Transfer_Interface.Projects = Me.Projects
        File_Transfer_Interface.Show()
    End Sub

    Private Sub ContextMenuStrip_FileList_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip_FileList.Opening
        ' The project and date handlers read SelectedItems(0), so they are enabled only with
        ' exactly one selected row.
        If (Me.ListView_FileTransfer_FilesOnInstrument.SelectedItems.Count = 1) Then
            Me.SelectAllFromThisProjectToolStripMenuItem.Enabled = True
            Me.SelectAllFromThisDateToolStripMenuItem.Enabled = True
        Else
            Me.SelectAllFromThisProjectToolStripMenuItem.Enabled = False
            Me.SelectAllFromThisDateToolStripMenuItem.Enabled = False
        End If
    End Sub

    Private Sub SelectAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllToolStripMenuItem.Click
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            l.Checked = True
        Next
    End Sub

    Private Sub SelectNoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectNoneToolStripMenuItem.Click
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            l.Checked = False
        Next
    End Sub

    Private Sub SelectAllOTDRToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllOTDRToolStripMenuItem.Click
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            ' Checks exactly the rows whose type text is "OTDR" and unchecks all others, replacing
            ' the current selection.
            If l.SubItems(1).Text = "OTDR" Then
                l.Checked = True
            Else
                l.Checked = False
            End If
        Next
    End Sub

    Private Sub SelectAllScopeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllScopeToolStripMenuItem.Click
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            If l.SubItems(1).Text = "Scope" Then
                l.Checked = True
            Else
                l.Checked = False
            End If
        Next
    End Sub

    Private Sub SelectAllLTSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllLTSToolStripMenuItem.Click
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            If l.SubItems(1).Text = "LTS" Then
                l.Checked = True
            Else
                l.Checked = False
            End If
        Next
    End Sub

    Private Sub SelectAllFromThisProjectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllFromThisProjectToolStripMenuItem.Click
        Dim Pr As String = Me.ListView_FileTransfer_FilesOnInstrument.SelectedItems(0).SubItems(2).Text
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            ' Matches on the shown project name, so different projects with the same name are
            ' selected together.
            If l.SubItems(2).Text = Pr Then
                l.Checked = True
            Else
                l.Checked = False
            End If
        Next
    End Sub

    Private Sub SelectAllFromThisDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectAllFromThisDateToolStripMenuItem.Click
        Dim D As String = Me.ListView_FileTransfer_FilesOnInstrument.SelectedItems(0).SubItems(4).Text
        For Each l As ListViewItem In Me.ListView_FileTransfer_FilesOnInstrument.Items
            ' Matches rows whose shown date-time text is identical, which requires the same
            ' minute, not just the same day.
            If l.SubItems(4).Text = D Then
                l.Checked = True
            Else
                l.Checked = False
            End If
        Next
    End Sub
End Class
