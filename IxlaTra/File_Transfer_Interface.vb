''' <summary>
''' Downloads the files checked on File_Selection_Interface from the instrument over a serial port
''' and saves them under the chosen folder, converting OTDR traces and scope images along the way.
''' Load builds FilesToDownload and borrows the main form's port, then a timer tick starts the
''' worker. DoWork downloads, converts and saves each file, reporting progress with snapshot objects
''' and logging failures to TextBox_Errors. On completion the form closes at once if nothing was
''' logged; otherwise it waits for Continue. CloseForm returns the port to frmMain.
''' </summary>
Public Class File_Transfer_Interface
    Private path As String = ""
    Public Projects As Collection
    Private FilesToDownload As New Collection
    Private ProjectsToDownload As New Collection
    Private ProjectMode As Boolean = False
    Public Class BkgWorkerProgressClass
        Public label1 As String
        Public label2 As String
        Public totalTransferred As Integer
        Public currentTransferred As Integer
    End Class

    Private Sub File_Transfer_Interface_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        path = File_Selection_Interface.TextBox_FileTransfer_SavePath.Text

        If File_Selection_Interface.TabControl1.SelectedTab.Text = "Files" Then
            For Each f As ListViewItem In File_Selection_Interface.ListView_FileTransfer_FilesOnInstrument.CheckedItems
                FilesToDownload.Add(File_Selection_Interface.GetFileFromListViewItem(f))
            Next
        Else
            ProjectMode = True
            For Each p As ListViewItem In File_Selection_Interface.ListView_FileTransfer_ProjectsOnInstrument.CheckedItems
                ' The project name is also the key, so two checked projects with the same name
                ' make Add throw.
                ProjectsToDownload.Add(p.SubItems(1).Text, p.SubItems(1).Text)
            Next
            ' A file is queued when its third column equals a checked project name; Collection
            ' indexes from 1, hence i + 1.
            For i = 0 To ProjectsToDownload.Count - 1
                For Each lvi As ListViewItem In File_Selection_Interface.ListView_FileTransfer_FilesOnInstrument.Items
                    If lvi.SubItems(2).Text = CStr(ProjectsToDownload.Item(i + 1)) Then
                        FilesToDownload.Add(File_Selection_Interface.GetFileFromListViewItem(lvi))
                    End If
                Next
            Next
        End If
        Label1.Text = "Complete: 0 of " + FilesToDownload.Count.ToString + " files"
        ProgressBar_Total.Maximum = FilesToDownload.Count

        ' The main form's port is closed here, and reopened only in CloseForm, so the two
        ' SerialPort objects never hold the port open together.
        SerialPort1.PortName = frmMain.SerialPort1.PortName
        SerialPort1.BaudRate = frmMain.SerialPort1.BaudRate
        frmMain.SerialPort1.Close()

        ' The timer lets Load return before the worker starts, and Tick stops the timer so the
        ' worker is started only once.
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Gives a few listed values fixed colours and turns every other value into a grey of 255 -
    ''' (255 - p) * 3, clamped to 0..255: p = 200 gives 90, and p = 100 gives -210, which clamps to
    ''' black.
    ''' </summary>
    Private Function ScopePaletteIndexToColor(ByVal p As Integer) As Color
        If p = 0 Then
            Return Color.Black
        ElseIf p = 34 Then
            Return Color.Red
        ElseIf p = 33 Then
            Return Color.Yellow
        ElseIf p = 32 Then
            Return Color.Green
        ElseIf p = 0 Then
            Return Color.Blue
        ElseIf p = 31 Then
            Return Color.White
        Else
            p = 255 - ((255 - p) * 3)
        End If

        If p < 0 Then
            p = 0
        ElseIf p > 255 Then
            p = 255
        End If
        Return Color.FromArgb(255, p, p, p)
    End Function

    'converts the file to BMP. Returns FALSE if fails, TRUE if succeeds.
    Private Function ConvertFrom7000AScopeFileToBitmap(ByRef f As File_Selection_Interface.InstrumentFile, path As String) As Boolean
        ' Pixel bytes start at offset 50 of the data, one byte per pixel, 240 x 200 = 48000 of
        ' them, filled row by row.
        Using image As New Bitmap(240, 200, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        Dim data(48000) As Byte

        For i = 0 To 47999
            data(i) = f.Data(i + 50)
        Next

        ' Bytes swap within each pair: data(0) colours pixel (1, 0) and data(1) colours pixel (0,
        ' 0); index 480 falls in row 2, column 0.
        For i = 0 To 23999
            Dim b0 As Integer = i * 2
            Dim b1 As Integer = (i * 2) + 1
            Dim c1 As System.Drawing.Color = ScopePaletteIndexToColor(data(b0))
            Dim c0 As System.Drawing.Color = ScopePaletteIndexToColor(data(b1))
            Dim y As Integer = Math.Floor(b0 / 240)
            Dim x As Integer = b0 - (y * 240)
            image.SetPixel(x, y, c0)
            y = Math.Floor(b1 / 240)
            x = b1 - (y * 240)
            image.SetPixel(x, y, c1)
        Next

        ' The bitmap is written to path\f.Name, so the caller must have added .bmp to the name
        ' already; a missing folder is created first.
        path = path + "\" + f.Name
        Try
            If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(path)) Then
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path))
            End If
        Catch ex As Exception
            Throw
        End Try
        image.Save(path, System.Drawing.Imaging.ImageFormat.Bmp)
        Return True
        End Using
    End Function

    'passed a reference to a byte array, and truncates the first 41 bytes, 
    'then cuts the data off before the last EOF marker. Returns FALSE if fails, else TRUE.
    Private Function ConvertFrom7000AOTDRFileToTelcordiaSOR(ByRef d() As Byte) As Boolean
        'each byte moves left 41 bytes, creating a 41 byte gap between the last remaining byte and the original end of the array.
        For i = 0 To d.Length - 42
            d(i) = d(i + 41)
        Next
        ' d is ByRef because Array.Resize replaces the array and the caller needs the shortened
        ' one.
        Array.Resize(d, d.Length - 41)

        ' Scans backward for &H45 &H4F &H46 and cuts just before it: with 100 bytes and the match
        ' at 95..97, 95 bytes remain. With no match the array stays shifted and False is returned.
        For i = d.Length - 1 To 2 Step -1
            If d(i) = &H46 AndAlso (d(i - 1) = &H4F And d(i - 2) = &H45) Then
                Array.Resize(d, i - 2)
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim p As New BkgWorkerProgressClass
        p.totalTransferred = 0
        For Each f As File_Selection_Interface.InstrumentFile In FilesToDownload
            If f IsNot Nothing Then
                p.label2 = My.Resources.str_Currently_Downloading_ & " " & f.Name & "(" & f.Type & ")"
                ' Each report gets a new object because ReportProgress reaches the UI thread
                ' later, and a shared p could change before it is shown.
                BackgroundWorker1.ReportProgress(0, New BkgWorkerProgressClass With {.label1 = p.label1, .label2 = p.label2, .totalTransferred = p.totalTransferred, .currentTransferred = p.currentTransferred})

                f.Download(SerialPort1, ProgressBar_Current)
                p.totalTransferred += 1
                p.currentTransferred = f.Data.Length
                p.label1 = "Complete: " & p.totalTransferred.ToString & " of " & FilesToDownload.Count.ToString & " files"
                BackgroundWorker1.ReportProgress(0, New BkgWorkerProgressClass With {.label1 = p.label1, .label2 = p.label2, .totalTransferred = p.totalTransferred, .currentTransferred = p.currentTransferred})

                Dim sPath As String
                ' Project files go into a subfolder named after the project found from the file's
                ' GUID.
                If ProjectMode = True Then
                    sPath = path + "\" + File_Selection_Interface.GetProjectNameFromGUID(f.ProjectGUID, Projects)
                Else
                    sPath = path
                End If

                If f.Type.ToUpper = "OTDR" Then 'gets rid of the first 41 bytes of the file (makes a Telcordia SOR file)
                    ' A failed conversion is only logged; the file is still saved.
                    If ConvertFrom7000AOTDRFileToTelcordiaSOR(f.Data) = False Then
                        AddErrorMessage(f.Name + ": " + My.Resources.str_Failed_to_convert_trace_to_Telcordia_format)
                    End If

                    If f.GetLongName = True Then
                        f.Name = f.LongName
                    End If
                    f.Name = f.Name & ".sor"

                ElseIf f.Type.ToUpper = "SCOPE" Then
                    ' The extension is added before conversion because the bitmap is saved under
                    ' f.Name. Continue For then skips the colon replacement and f.Save, so the
                    ' bitmap is the only output for scope files.
                    f.Name = f.Name & ".bmp"
                    Try
                        ConvertFrom7000AScopeFileToBitmap(f, sPath)
                    Catch ex As Exception
                        AddErrorMessage(f.Name & ": " + My.Resources.str_Failed_to_convert_scope_image_to_bitmap__System_message_follows_ + " " & ex.Message)
                    End Try
                    If BackgroundWorker1.CancellationPending Then
                        Exit Sub
                    End If
                    Continue For

                ElseIf f.Type.ToUpper = "LTS" Then
                    f.Name = f.Name + ".lts"
                ElseIf f.Type.ToUpper = "OSA" Then
                    f.Name = f.Name + ".osa"
                End If
                f.Name = Replace(f.Name, ":", "-")

                Dim err As String = f.Save(sPath)
                If err <> "" Then
                    AddErrorMessage(f.Name & ": " & err)
                End If

                ' Cancellation is checked only between files, so a download in progress finishes
                ' first.
                If BackgroundWorker1.CancellationPending Then
                    Exit Sub
                Else
                    Threading.Thread.Sleep(10)
                End If
            End If
        Next
    End Sub

    Private Sub AddErrorMessage(ByVal s As String)
        ' DoWork calls this on the worker thread, so the call is marshalled to the UI thread and
        ' the worker waits for it.
        If TextBox_Errors.InvokeRequired Then
            TextBox_Errors.Invoke(New Action(Of String)(AddressOf AddErrorMessage), s)
            Return
        End If
        ' The placeholder is cleared on the first message; RunWorkerCompleted treats any other
        ' text as a sign that something was logged.
        If TextBox_Errors.Text = My.Resources.str_No_warnings_or_errors_so_far Then
            TextBox_Errors.Text = ""
        End If
        TextBox_Errors.AppendText(s + vbCrLf)
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim p As BkgWorkerProgressClass = e.UserState

        Label1.Text = p.label1
        Label2.Text = p.label2
        ProgressBar_Current.Value = p.currentTransferred
        ProgressBar_Total.Value = p.totalTransferred

        Refresh()
    End Sub

    'RETURNS: If all files saved successfully, returns ""
    '   Otherwise, returns a string of errors.
    Private Function SaveProjectFiles() As String
        Dim project As File_Selection_Interface.InstrumentProject = Nothing
        Dim path As String
        Dim errorstring As String = ""

        For Each Scope1 As String In ProjectsToDownload
            project = Nothing
            For Each item As File_Selection_Interface.InstrumentProject In File_Selection_Interface.Projects
                If Scope1 = item.Name Then
                    project = item
                    Exit For
                End If
            Next

            If project Is Nothing Then
                errorstring += "Could not save project file for: " & Scope1 & vbCrLf & vbCrLf
            Else
                path = Me.path & "\" & project.Name & "\" & project.Name & ".pjt"
                project.Save(path)
            End If
        Next
        Return errorstring
    End Function

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            AddErrorMessage(e.Error.Message)
        End If
        If TextBox_Errors.Text <> My.Resources.str_No_warnings_or_errors_so_far Then
            MessageBox.Show(My.Resources.str_Errors_occurred_during_transfer__See_error_log, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Button_Cancel_Click reads this text to decide whether to close the form.
            Button_Cancel.Text = My.Resources.str_Continue
        Else
            CloseForm()
        End If
    End Sub

    Public Sub CloseForm()
        ' The local port must close before the main form reopens the same port; the save folder is
        ' then stored in settings.
        SerialPort1.Close()
        frmMain.SerialPort1.Open()
        My.Settings.FileDirectory = path
        frmMain.FileList_Refresh()
        File_Selection_Interface.Close()

        Close()
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        If Button_Cancel.Text = My.Resources.str_Continue Then
            CloseForm()
        Else
            ' CancelAsync only sets CancellationPending, which DoWork polls. RunWorkerCompleted
            ' still runs afterwards, and the disabled button blocks repeated requests in the
            ' meantime.
            BackgroundWorker1.CancelAsync()
            Button_Cancel.Text = My.Resources.str_Cancellation_Pending___
            Button_Cancel.Enabled = False
        End If
    End Sub
End Class
