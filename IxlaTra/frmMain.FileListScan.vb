' Fills and sizes two list views for the working directory kept in settings: a folder list with
' per-folder trace counts, and a file list of measurement files whose extension matches the
' selected tab. FileList_Refresh rebuilds the folder list synchronously, records which rows are
' colored as the primary (red) and secondary (blue) loaded files, stops any running scan, shows a
' progress overlay and starts the background worker. DoWork reads the files off the UI thread,
' ProgressChanged passes done/total counts to the overlay, and RunWorkerCompleted repopulates the
' list, restores the colors, hides the overlay and sizes the columns. FileList_AutoSize then fixes
' the splitter to the file columns' total width and finally calls FolderList_AutoSize, which
' shortens header texts and shrinks the font until the folder columns fit that width.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reloads each listed file as an OTDR trace and rewrites any sub-item reading Pass or Fail, in
    ''' any letter case, with the newly computed result. Each row's Name holds the full path. Rows
    ''' whose file fails to load keep their old text.
    ''' </summary>
    Public Sub FileList_Refresh_PassStatus()
        For Each lvItem As ListViewItem In ListView_FileList.Items
            Dim filepath As String = lvItem.Name

            Dim Trace As New OTDR_Trace_Class(filepath)
            If Trace.Load Then
                Trace.DeterminePassFail()

                For Each LVsItem As ListViewItem.ListViewSubItem In lvItem.SubItems
                    If LVsItem.Text.ToUpper = "PASS" Or LVsItem.Text.ToUpper = "FAIL" Then
                        If Trace.Pass Then
                            LVsItem.Text = "Pass"
                        Else
                            LVsItem.Text = "Fail"
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The "[BACK]" sentinel row gets only its text and a light yellow background, with no
    ''' sub-items. Other rows keep the full path in Name for lookups and show only the last path
    ''' segment. Their sub-items are the count, the date and the project marker, in that order.
    ''' </summary>
    Public Sub ProjectList_AddNewEntry(path As String, numFiles As Integer, _date As String, isProject As Boolean)
        Dim lvEntry As New ListViewItem

        If path = "[BACK]" Then
            lvEntry.Name = path
            lvEntry.Text = path
            ListView_ProjectList.Items.Add(lvEntry)

            lvEntry.BackColor = Color.LightYellow
            Return
        End If

        lvEntry.Name = path
        lvEntry.Text = IO.Path.GetFileName(path)
        ' The integer count is converted to text when the sub-item is created.
        lvEntry.SubItems.Add(numFiles)
        lvEntry.SubItems.Add(_date)

        ' ProjectList_Refresh always passes False, so its rows get an empty marker column.
        If isProject Then
            lvEntry.SubItems.Add("*")
        Else
            lvEntry.SubItems.Add("")
        End If

        ListView_ProjectList.Items.Add(lvEntry)
    End Sub

    ''' <summary>
    ''' Depth-first search that returns True at the first .PJT or .SOR file, compared
    ''' case-insensitively, in the folder or any subfolder below it. A tree with no such file
    ''' returns False. Errors while listing a directory propagate to the caller.
    ''' </summary>
    Public Function PathHasFiles(path As String) As Boolean
        For Each item As String In IO.Directory.GetFiles(path)
            If IO.Path.GetExtension(item).ToUpper = ".PJT" Then
                Return True
            End If
            If IO.Path.GetExtension(item).ToUpper = ".SOR" Then
                Return True
            End If
        Next

        For Each item As String In IO.Directory.GetDirectories(path)
            If PathHasFiles(item) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Lists only the immediate subfolders of the working directory. The BACK row is added first,
    ''' even when the directory is missing. Each folder's count covers .SOR files directly inside
    ''' it, not in nested folders. The sorter is installed after all rows are added, so the rows are
    ''' sorted once.
    ''' </summary>
    Public Sub ProjectList_Refresh()
        Dim sPath As String = My.Settings.FileDirectory

        ListView_ProjectList.BeginUpdate()
        ListView_ProjectList.Items.Clear()

        ProjectList_AddNewEntry("[BACK]", 0, "", False)

        If Not IO.Directory.Exists(sPath) Then
            ListView_ProjectList.EndUpdate()
            Return
        End If

        For Each folder As String In IO.Directory.GetDirectories(sPath)
            ' Declared As Object, so the increments below are late-bound. The value still holds an
            ' integer count.
            Dim numFiles As Object = 0
            Dim _date As String = ""

            'skip hidden attributes
            Dim info As New IO.DirectoryInfo(folder)
            ' Folders with any of these five attribute flags are left out of the list entirely.
            If info.Attributes.HasFlag(IO.FileAttributes.Hidden) Then
                Continue For
            End If
            If info.Attributes.HasFlag(IO.FileAttributes.Compressed) Then
                Continue For
            End If
            If info.Attributes.HasFlag(IO.FileAttributes.Encrypted) Then
                Continue For
            End If
            If info.Attributes.HasFlag(IO.FileAttributes.Offline) Then
                Continue For
            End If
            If info.Attributes.HasFlag(IO.FileAttributes.System) Then
                Continue For
            End If

            Try
                For Each file As String In IO.Directory.GetFiles(folder)
                    'is a project file
                    If IO.Path.GetExtension(file).ToUpper = ".PJT" Then

                    End If

                    If IO.Path.GetExtension(file).ToUpper = ".SOR" Then
                        numFiles += 1
                    End If
                Next

            Catch ex As Exception
                ' If the folder can't be listed, for example because access is denied, no row is
                ' added for it.
                Continue For
            End Try

            ' _date is still empty at this point, so the folder's creation time is used. The
            ' escaped slashes give literal "/" separators whatever the culture's date separator
            ' is.
            If _date = "" Then
                _date = IO.Directory.GetCreationTime(folder).ToString("MM\/dd\/yyyy")
            End If

            ProjectList_AddNewEntry(folder, numFiles, _date, False)
        Next

        ' The comparer takes the last clicked column and the current sort order. Assigning it
        ' sorts the rows that were just added.
        ListView_ProjectList.ListViewItemSorter = New ProjectListComparer(ListView_ProjectList_LastColumnClicked, ListView_ProjectList.Sorting)
        ListView_ProjectList.EndUpdate()
    End Sub

    ''' <summary>
    ''' The order matters. The loaded-file paths must be read from the row colors before the
    ''' worker's completion clears the list. The old scan must be fully stopped before
    ''' RunWorkerAsync, which raises an error while the worker is busy.
    ''' </summary>
    Public Sub FileList_Refresh()
        TextBox_FileListDirectory.Text = My.Settings.FileDirectory

        Try
            ProjectList_Refresh()
        Catch ex As Exception
            ' If the folder rebuild throws part-way through, drawing is re-enabled here and the
            ' error is otherwise ignored.
            ListView_ProjectList.EndUpdate()
        End Try

        ' The row colors are the only record of the loaded files read here. RunWorkerCompleted
        ' recolors the rows whose Name matches these paths.
        PathOfPrimaryLoadedFile = ""
        PathOfSecondaryLoadedFile = ""
        Try
            For Each lvItem As ListViewItem In ListView_FileList.Items
                If lvItem.ForeColor = Color.Red Then
                    PathOfPrimaryLoadedFile = lvItem.Name
                ElseIf lvItem.ForeColor = Color.Blue Then
                    PathOfSecondaryLoadedFile = lvItem.Name
                End If
            Next
        Catch ex As Exception

        End Try

        If BackgroundWorker_UpdateFileList.IsBusy Then
            BackgroundWorker_UpdateFileList.CancelAsync()
            ' IsBusy clears only when the worker's completion is handled on this UI thread.
            ' DoEvents pumps messages so that handling can run and the loop can end.
            Do While BackgroundWorker_UpdateFileList.IsBusy
                My.Application.DoEvents()
            Loop
        End If

        FileListScan_Show()
        BackgroundWorker_UpdateFileList.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Builds the overlay once. Later calls return immediately because the panel already exists.
    ''' The panel starts hidden inside the splitter's left pane.
    ''' </summary>
    Private Sub FileListScan_EnsureCreated()
        If FileListScanPanel IsNot Nothing Then Return

        ' --- Label ---
        FileListScanLabel = New Label()
        FileListScanLabel.AutoSize = False
        FileListScanLabel.TextAlign = ContentAlignment.MiddleCenter
        FileListScanLabel.SetBounds(4, 5, 232, 15)

        ' --- ProgressBar ---
        FileListScanBar = New ProgressBar()
        FileListScanBar.Minimum = 0
        FileListScanBar.Maximum = 100
        FileListScanBar.SetBounds(8, 23, 224, 14)

        ' --- Container panel ---
        FileListScanPanel = New Panel()
        FileListScanPanel.BorderStyle = BorderStyle.FixedSingle
        FileListScanPanel.BackColor = SystemColors.Info
        FileListScanPanel.Size = New Size(240, 44)
        FileListScanPanel.Visible = False
        FileListScanPanel.Controls.Add(FileListScanLabel)
        FileListScanPanel.Controls.Add(FileListScanBar)

        SplitContainer1.Panel1.Controls.Add(FileListScanPanel)
    End Sub

    Private Sub FileListScan_Show()
        FileListScan_EnsureCreated()

        'Re-center on every show (handles resize while scan runs)
        Dim bounds = ListView_FileList.Bounds
        ' Centers the panel over the list using integer division. Example: a 300×400 list at (0,0)
        ' and a 240×44 panel give a location of (30, 178).
        FileListScanPanel.Location = New Point(
            bounds.Left + (bounds.Width - FileListScanPanel.Width) \ 2,
            bounds.Top + (bounds.Height - FileListScanPanel.Height) \ 2)

        ' Resetting the bar and label here keeps the previous scan's counts from showing.
        FileListScanBar.Value = 0
        FileListScanLabel.Text = "Scanning..."
        FileListScanPanel.Visible = True
        ' Brought to the front so the panel draws above the list view.
        FileListScanPanel.BringToFront()
    End Sub

    Private Sub FileListScan_Hide()
        If FileListScanPanel IsNot Nothing Then
            FileListScanPanel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The multiplication is done in Long so large counts can't overflow. Math.Max keeps an empty
    ''' folder from dividing by zero. Example: 3 of 8 gives 300\8 = 37. The clamp keeps Value inside
    ''' the bar's 0–100 range, where ProgressBar.Value accepts it.
    ''' </summary>
    Private Sub FileListScan_Report(done As Integer, total As Integer)
        If FileListScanPanel IsNot Nothing Then
            Dim pct As Integer = CInt(done * 100L \ Math.Max(total, 1))
            If pct < 0 Then pct = 0
            If pct > 100 Then pct = 100
            FileListScanBar.Value = pct
            FileListScanLabel.Text = "Scanning... " & done.ToString() & " / " & total.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Appends to the caller's list and does not clear it, so the list must already exist. The
    ''' filter includes the dot and is compared case-insensitively, so ".sor" matches "A.SOR". An
    ''' empty filter takes every selected row.
    ''' </summary>
    Public Sub FileList_GetSelectedItemPaths(ByRef items As List(Of String), Optional typeFilter As String = "")
        For Each lvItem As ListViewItem In ListView_FileList.SelectedItems
            If typeFilter = "" OrElse IO.Path.GetExtension(lvItem.Name).ToUpper = typeFilter.ToUpper Then
                items.Add(lvItem.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same as the selected-items version, but over every row in the list.
    ''' </summary>
    Public Sub FileList_GetAllItemPaths(ByRef items As List(Of String), Optional typeFilter As String = "")
        For Each lvItem As ListViewItem In ListView_FileList.Items
            If typeFilter = "" OrElse IO.Path.GetExtension(lvItem.Name).ToUpper = typeFilter.ToUpper Then
                items.Add(lvItem.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and reads the selected tab and the settings from there. If none of
    ''' the three tabs is selected, fileExt stays empty: only files without an extension are counted
    ''' for progress, and none of them is added to the result.
    ''' </summary>
    Private Sub BackgroundWorker_UpdateFileList_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker_UpdateFileList.DoWork
        'EXECUTES ASYNCHRONOUSLY (ON SECONDARY THREAD)
        Dim collectionOfFiles As New Collection
        Dim path As String = My.Settings.FileDirectory
        Dim fileExt As String = ""

        'check filetype based on selected tab
        If Tab_Control.SelectedTab.Name = "OTDR_Tab_Page" Then
            fileExt = ".sor"
        ElseIf Tab_Control.SelectedTab.Name = "OSA_Tab_Page" Then
            fileExt = ".osa"
        ElseIf Tab_Control.SelectedTab.Name = "LTS_Tab_Page" Then
            fileExt = ".lts"
        End If

        'exits if path doesn't exist
        If Not IO.Directory.Exists(path) Then
            ' An empty result makes the completion handler clear the file list.
            e.Result = collectionOfFiles
            Return
        End If

        ' Collect matching file paths first so we know the total for progress
        Dim allFiles As New List(Of String)
        ' Only top-level files are listed, and they are collected first so the total is known
        ' before the slow loads. An exception here reaches e.Error, which the completion handler
        ' turns into an empty list.
        For Each filepath As String In IO.Directory.GetFiles(path)
            If IO.Path.GetExtension(filepath).ToUpper = fileExt.ToUpper Then
                allFiles.Add(filepath)
            End If
        Next

        Dim totalFiles As Integer = allFiles.Count
        Dim done As Integer = 0
        Dim lastPct As Integer = -1

        ' iterate through asynchronously on secondary process thread
        BackgroundWorker_UpdateFileList.ReportProgress(0, New Integer() {0, totalFiles})
        For Each filepath As String In allFiles

            ' Checked once per file, so a cancel takes effect after the current file finishes
            ' loading. e.Cancel makes the completion handler leave the list untouched.
            If BackgroundWorker_UpdateFileList.CancellationPending Then
                'abort function
                e.Cancel = True
                Return
            End If

            Dim _file As New FileListEntry

            'Builds and adds OTDR entries
            If fileExt = ".sor" Then
                'create file class
                Dim Trace As New OTDR_Trace_Class(filepath)
                ' A trace that fails to load is left out but still counted. This report is sent
                ' without the lastPct check.
                If Not Trace.Load Then
                    done += 1
                    BackgroundWorker_UpdateFileList.ReportProgress(CInt(done * 100L \ Math.Max(totalFiles, 1)), New Integer() {done, totalFiles})
                    Continue For
                End If
                Trace.DeterminePassFail()

                'add to list
                _file.filepath = filepath
                _file.name = IO.Path.GetFileName(filepath)
                ' Keeps only the text before the first space of the test date.
                _file._date = Trace.Header.TestDate.Split(" ")(0)
                _file.range = Trace.RangeString
                _file.wavelength = Trace.WavelengthString
                _file.pulsewidth = Trace.PulseWidthString
                _file.pass = Trace.Pass

                collectionOfFiles.Add(_file)
            ElseIf fileExt = ".lts" Then
                'adds LTS entries
                _file.filepath = filepath
                _file.name = IO.Path.GetFileName(filepath)
                _file._date = LTS.getDate(filepath).ToString("MM/dd/yyyy")
                ' LTS and OSA entries have no pass/fail check, so they are stored as passing.
                _file.pass = True

                collectionOfFiles.Add(_file)

            ElseIf fileExt = ".osa" Then
                'adds OSA entires
                _file.filepath = filepath
                _file.name = IO.Path.GetFileName(filepath)
                _file._date = OSA_File_Class.getDate(filepath)
                _file.pass = True

                collectionOfFiles.Add(_file)
            End If

            'report progress
            done += 1
            ' Reports only when the integer percent changes, which caps the cross-thread messages
            ' at about one per percent. With 1000 files, a report goes out at done = 1 and then
            ' about every tenth file.
            Dim pct As Integer = CInt(done * 100L \ Math.Max(totalFiles, 1))
            If pct <> lastPct Then
                lastPct = pct
                BackgroundWorker_UpdateFileList.ReportProgress(pct, New Integer() {done, totalFiles})
            End If

        Next

        e.Result = collectionOfFiles
    End Sub

    Private Sub BackgroundWorker_UpdateFileList_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker_UpdateFileList.ProgressChanged
        ' UserState carries {done, total}. The percent argument is ignored because
        ' FileListScan_Report recomputes it from the counts.
        Dim counts As Integer() = TryCast(e.UserState, Integer())
        If counts IsNot Nothing Then
            FileListScan_Report(counts(0), counts(1))
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A cancelled scan changes nothing, and the next FileList_Refresh shows
    ''' the overlay again. An error, or a result that is not a Collection, is treated as an empty
    ''' result.
    ''' </summary>
    Private Sub BackgroundWorker_UpdateFileList_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker_UpdateFileList.RunWorkerCompleted

        If e.Cancelled Then
            ' Scan was cancelled - do nothing
        Else
            'Load info from result
            Dim collectionOfFiles As Collection = If(e.Error Is Nothing, TryCast(e.Result, Collection), Nothing)
            If collectionOfFiles Is Nothing Then
                collectionOfFiles = New Collection()
            End If

            ListView_FileList.BeginUpdate()
            ' The Finally block re-enables drawing and hides the overlay even if adding a row
            ' throws.
            Try
                ListView_FileList.Items.Clear()

                For Each _file As FileListEntry In collectionOfFiles
                    FileList_AddNewEntry(_file.filepath, _file.name, _file._date, _file.range, _file.wavelength, _file.pulsewidth, _file.pass)
                Next

                ' set loaded file colors
                For Each lviItem As ListViewItem In ListView_FileList.Items
                    ' Rows are matched by the full path in Name. If one path is both primary and
                    ' secondary, red wins.
                    If lviItem.Name = PathOfPrimaryLoadedFile Then
                        lviItem.ForeColor = Color.Red
                    ElseIf lviItem.Name = PathOfSecondaryLoadedFile Then
                        lviItem.ForeColor = Color.Blue
                    End If
                Next

                ' Runs after the rows are added, because sizing measures the column content.
                FileList_AutoSize()

            Finally
                ListView_FileList.EndUpdate()
                FileListScan_Hide()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Hidden columns have zero width, so they add nothing to the total.
    ''' </summary>
    Public Function FileList_GetTotalColumnWidth() As Integer
        Dim Width = 0
        For Each col As ColumnHeader In ListView_FileList.Columns
            Width += col.Width
        Next
        Return Width
    End Function

    ''' <summary>
    ''' Covers the first three folder-list columns, so each array needs at least three elements. The
    ''' header width is the measured text plus 8 pixels of padding. AutoResizeColumns actually
    ''' resizes the columns, and their new widths are read back as content widths.
    ''' </summary>
    Public Sub FolderList_AutoSize_GetDesiredSize(ByRef header() As Integer, ByRef content() As Integer, ByRef largest() As Integer)
        'Get column header name sizes
        For i = 0 To 2
            header(i) = TextRenderer.MeasureText(ListView_ProjectList.Columns(i).Text, ListView_ProjectList.Font).Width + 8
        Next

        ListView_ProjectList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Dim maxContent(0 To 4) As Integer
        For i = 0 To 2
            content(i) = ListView_ProjectList.Columns(i).Width
        Next

        'Figure out which is larger for each column
        For i = 0 To 2
            If header(i) > content(i) Then
                largest(i) = header(i)
            Else
                largest(i) = content(i)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Compares the folder columns' needs with the file list's total column width, not the folder
    ''' list's own. If they fit, the spare width is split equally among the three columns: 300
    ''' available and 240 needed gives each column 20 more. If they don't fit, the columns keep
    ''' their content widths and the result is False.
    ''' </summary>
    Public Function FolderList_AutoSize_Try() As Boolean
        Dim totalColumnWidth As Object = FileList_GetTotalColumnWidth()
        Dim contentSize(0 To 2) As Integer
        Dim headerSize(0 To 2) As Integer
        Dim largestSize(0 To 2) As Integer
        FolderList_AutoSize_GetDesiredSize(headerSize, contentSize, largestSize)
        Dim totalDesiredSize = 0
        For i = 0 To 2
            totalDesiredSize += largestSize(i)
        Next

        If totalDesiredSize <= totalColumnWidth Then
            'calculates remaining space
            Dim remainingSpace = totalColumnWidth - totalDesiredSize
            'divide remaing space equally
            Dim adjustPercent = remainingSpace / 3
            'Add
            For i = 0 To 2
                ' remainingSpace / 3 is a Double, so the width is rounded on assignment: 61 spare
                ' pixels add 20 (20.33 rounded) to each column.
                ListView_ProjectList.Columns(i).Width = largestSize(i) + adjustPercent
            Next
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Tries progressively tighter layouts: default 8-point font with full headers, then a shorter
    ''' name header, then "#" for the count header, then the font reduced one point at a time down
    ''' to 6. Every exit calls EndUpdate. If nothing fits, the list is left at 6 points with content
    ''' widths.
    ''' </summary>
    Public Sub FolderList_AutoSize()
        ListView_ProjectList.BeginUpdate()

        ' Resets the font on each call so a size reduced by an earlier run does not carry over.
        ListView_ProjectList.Font = New Font(New FontFamily("Microsoft Sans Serif"), 8, FontStyle.Regular)
        For Each lvItem As ListViewItem In ListView_ProjectList.Items
            lvItem.Font = New Font(New FontFamily("Microsoft Sans Serif"), 8, FontStyle.Regular)
        Next
        ListView_ProjectList.Columns(0).Text = My.Resources.str_Folder_Name
        ListView_ProjectList.Columns(1).Text = My.Resources.str_Files
        If FolderList_AutoSize_Try() Then
            ListView_ProjectList.EndUpdate()
            Return
        End If

        ListView_ProjectList.Columns(0).Text = My.Resources.str_Name
        If FolderList_AutoSize_Try() Then
            ListView_ProjectList.EndUpdate()
            Return
        End If

        If FolderList_AutoSize_Try() Then
            ListView_ProjectList.EndUpdate()
            Return
        End If

        If FolderList_AutoSize_Try() Then
            ListView_ProjectList.EndUpdate()
            Return
        End If

        ListView_ProjectList.Columns(1).Text = "#"
        If FolderList_AutoSize_Try() Then
            ListView_ProjectList.EndUpdate()
            Return
        End If

        ' Late-bound Object holding the font size. Starting from 8, the loop tries 7 and then 6.
        Dim fontSize As Object = ListView_ProjectList.Font.Size

        While fontSize > 6
            fontSize -= 1
            ListView_ProjectList.Font = New Font(New FontFamily("Microsoft Sans Serif"), fontSize, FontStyle.Regular)
            For Each lvItem As ListViewItem In ListView_ProjectList.Items
                lvItem.Font = New Font(New FontFamily("Microsoft Sans Serif"), fontSize, FontStyle.Regular)
            Next
            If FolderList_AutoSize_Try() Then
                ListView_ProjectList.EndUpdate()
                Return
            End If
        End While

        ListView_ProjectList.EndUpdate()
    End Sub


    ''' <summary>
    ''' Column indices follow the settings names: 0 name, 1 date, 2 range, 3 wavelength, 4 pulse
    ''' width, 5 pass. Each column is sized to its content plus 8, then raised to its minimum, and
    ''' then hidden columns are set to zero width. The OSA and LTS tabs show only the name and date
    ''' columns.
    ''' </summary>
    Public Sub FileList_AutoSize()
        Dim numDisplayedColumns = 6

        'preferences
        ListView_FileList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        For Each lvCol As ColumnHeader In ListView_FileList.Columns
            Dim col = lvCol
            col.Width = col.Width + 8
        Next
        If ListView_FileList.Columns.Item(0).Width < 60 Then
            ListView_FileList.Columns.Item(0).Width = 60
        End If
        If ListView_FileList.Columns.Item(1).Width < 35 Then
            ListView_FileList.Columns.Item(1).Width = 35
        End If
        If ListView_FileList.Columns.Item(2).Width < 45 Then
            ListView_FileList.Columns.Item(2).Width = 45
        End If
        If ListView_FileList.Columns.Item(3).Width < 75 Then
            ListView_FileList.Columns.Item(3).Width = 75
        End If
        If ListView_FileList.Columns.Item(4).Width < 85 Then
            ListView_FileList.Columns.Item(4).Width = 85
        End If
        If ListView_FileList.Columns.Item(5).Width < 60 Then
            ListView_FileList.Columns.Item(5).Width = 60
        End If

        If Tab_Control.SelectedTab.Name = "OTDR_Tab_Page" Then
            If My.Settings.ColumnEnabled_Date = False Then
                ListView_FileList.Columns.Item(1).Width = 0
                numDisplayedColumns -= 1
            End If
            If My.Settings.ColumnEnabled_Range = False Then
                ListView_FileList.Columns.Item(2).Width = 0
                numDisplayedColumns -= 1
            End If
            If My.Settings.ColumnEnabled_Wavelength = False Then
                ListView_FileList.Columns.Item(3).Width = 0
                numDisplayedColumns -= 1
            End If
            If My.Settings.ColumnEnabled_PulseWidth = False Then
                ListView_FileList.Columns.Item(4).Width = 0
                numDisplayedColumns -= 1
            End If
            If My.Settings.ColumnEnabled_Pass = False Then
                ListView_FileList.Columns.Item(5).Width = 0
                numDisplayedColumns -= 1
            End If
        ElseIf Tab_Control.SelectedTab.Name = "OSA_Tab_Page" Then
            ListView_FileList.Columns.Item(2).Width = 0
            ListView_FileList.Columns.Item(3).Width = 0
            ListView_FileList.Columns.Item(4).Width = 0
            ListView_FileList.Columns.Item(5).Width = 0
            numDisplayedColumns = 2
        ElseIf Tab_Control.SelectedTab.Name = "LTS_Tab_Page" Then
            ListView_FileList.Columns.Item(2).Width = 0
            ListView_FileList.Columns.Item(3).Width = 0
            ListView_FileList.Columns.Item(4).Width = 0
            ListView_FileList.Columns.Item(5).Width = 0
            numDisplayedColumns = 2
        End If

        Dim totalWidth As Object = FileList_GetTotalColumnWidth()
        Const minWidth = 220
        ' Tops the list up to 220 pixels, split over the visible columns. Example on the OSA tab
        ' with widths 60 and 35: the shortfall is 125, so each column gets 62.5 more, and the
        ' widths round to 122 and 98, a total of 220.
        If totalWidth < minWidth Then
            Dim increaseWidth = (minWidth - totalWidth) / numDisplayedColumns
            For Each col As ColumnHeader In ListView_FileList.Columns
                ' Zero-width columns are skipped so hidden columns stay hidden.
                If col.Width = 0 Then Continue For
                col.Width = col.Width + increaseWidth
            Next
        End If

        totalWidth = FileList_GetTotalColumnWidth()

        'if listview items can't all be shown due to height
        If ListView_FileList.Items.Count Then
            If ListView_FileList.ClientSize.Height < (ListView_FileList.Items.Count - 1) * ListView_FileList.Items(0).Bounds.Height Then
                totalWidth += 18
            End If
        End If

        ' The left pane is set to exactly the width of the columns, and the splitter is locked
        ' there.
        SplitContainer1.SplitterDistance = totalWidth
        SplitContainer1.IsSplitterFixed = True

        ListView_FileList.Height = Me.Height - (ListView_FileList.Location.Y + SplitContainer1.Location.Y) - 42

        Panel_ProjectProperties.Visible = False

        ' Runs last because FolderList_AutoSize_Try measures against the file-list columns that
        ' were just set.
        FolderList_AutoSize()
    End Sub

    Public Sub FileList_SelectDirectory()
        If IO.Directory.Exists(My.Settings.FileDirectory) Then
            FolderBrowserDialog.SelectedPath = My.Settings.FileDirectory
        Else
            FolderBrowserDialog.SelectedPath = 0
        End If
        FolderBrowserDialog.Description = My.Resources.str_Select_working_directory

        ' Cancelling the dialog leaves the graph, the settings and the lists unchanged.
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            'clears all traces from graph
            ClearTraces()

            'saves directory to settings
            My.Settings.FileDirectory = FolderBrowserDialog.SelectedPath
            My.Settings.Save()

            'updates list
            FileList_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Returns the first top-level .PJT file in GetFiles order. Returns an empty string when there
    ''' is none or when the directory is missing.
    ''' </summary>
    Public Function ProjectList_GetProjectFile() As String
        If Not IO.Directory.Exists(My.Settings.FileDirectory) Then Return ""
        For Each item As String In IO.Directory.GetFiles(My.Settings.FileDirectory)
            If IO.Path.GetExtension(item).ToUpper = ".PJT" Then
                Return item
            End If
        Next
        Return ""
    End Function

    Public Function ProjectList_IsCurrentDirectoryAProject() As Boolean
        If ProjectList_GetProjectFile() = "" Then Return False
        Return True
    End Function


    Public Function Is_Trace_Loaded_To_Graph(path As String) As Boolean
        If OTDR.Graph.LoadedTraces.Contains(path) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub UnloadAllTracesFromGraph()

        ' Unloads the primary trace first, then the secondary.
        UnloadTraceFromGraph(OTDR.Graph.PrimaryTrace)
        UnloadTraceFromGraph(OTDR.Graph.SecondaryTrace)

    End Sub

End Class
