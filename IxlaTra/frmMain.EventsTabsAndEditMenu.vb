' Handles the main form's event table, tab painting, file-list context menu, scope-image (LTS)
' panel, analysis features and Edit menu, mostly by acting on OTDR.Graph and its primary trace.
' Edits to a trace's events or test standard follow one pattern: read the primary trace's path,
' change or save the file, call ClearTraces, then LoadTelcordiaTraceFromPath so every view is
' rebuilt from the file. Batch handlers collect .sor paths from the file list, process them one at
' a time with ClearTraces between files, and reopen the previous primary trace at the end.
' UnloadTraceFromGraph writes the graph's cursor, splice-zone and zoom state into a trace before
' saving and detaching it, then picks a new primary trace if needed.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing when Trace is Nothing. The order matters: cursor, splice and zoom values are
    ''' read from OTDR.Graph and stored on Trace before Save is called, so they are part of what is
    ''' saved, and the curve is taken off the graph only after that.
    ''' </summary>
    Public Sub UnloadTraceFromGraph(Trace As OTDR_Trace_Class)

        If Trace IsNot Nothing Then

            ' ActiveCursor stores 0 when cursor A (Cursors(0)) is active and 1 in every other
            ' case.
            If OTDR.Graph.Cursors(0).Active Then
                Trace.ActiveCursor = 0
            Else
                Trace.ActiveCursor = 1
            End If
            Trace.CursorAIndex = OTDR.Graph.Cursors(0).Index
            Trace.CursorBIndex = OTDR.Graph.Cursors(1).Index
            ' The eight splice endpoint offsets go into fixed slots, slot = cursor*4 + zone*2 +
            ' endpoint; for example cursor B (1), zone 1, endpoint 0 lands in slot 1*4 + 1*2 + 0 =
            ' 6.
            Trace.SpliceOffset(0) = OTDR.Graph.Cursors(0).SpliceZones(0).EndPoints(0).CursorOffset
            Trace.SpliceOffset(1) = OTDR.Graph.Cursors(0).SpliceZones(0).EndPoints(1).CursorOffset
            Trace.SpliceOffset(2) = OTDR.Graph.Cursors(0).SpliceZones(1).EndPoints(0).CursorOffset
            Trace.SpliceOffset(3) = OTDR.Graph.Cursors(0).SpliceZones(1).EndPoints(1).CursorOffset
            Trace.SpliceOffset(4) = OTDR.Graph.Cursors(1).SpliceZones(0).EndPoints(0).CursorOffset
            Trace.SpliceOffset(5) = OTDR.Graph.Cursors(1).SpliceZones(0).EndPoints(1).CursorOffset
            Trace.SpliceOffset(6) = OTDR.Graph.Cursors(1).SpliceZones(1).EndPoints(0).CursorOffset
            Trace.SpliceOffset(7) = OTDR.Graph.Cursors(1).SpliceZones(1).EndPoints(1).CursorOffset
            Trace.Zoom = OTDR.Graph.Zoom
            Trace.ZoomY = OTDR.Graph.ZoomY
            Trace.Save()
            OTDR.Graph.RemoveCurve(Trace.ZedGraph.CurveItem)
            ' Curve and list entry are removed before the primary check below, so the loop that
            ' chooses a new primary trace cannot pick this trace again.
            OTDR.Graph.LoadedTraces.Remove(Trace.FilePath)


            ' When the unloaded trace was primary, its map curve is removed and every tab is
            ' updated with Nothing, clearing them; then the first non-null trace still in
            ' LoadedTraces, if any, is promoted through ChangePrimaryTrace.
            If OTDR.Graph.PrimaryTrace Is Trace Then
                OTDR.Map.RemoveCurve(OTDR.Graph.PrimaryTrace.Map.CurveItem)
                OTDR.Graph.PrimaryTrace = Nothing
                OTDR.ThresholdTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
                OTDR.SummaryTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
                OTDR.IdentificationTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
                OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)

                For Each ChildTrace As OTDR_Trace_Class In OTDR.Graph.LoadedTraces
                    If ChildTrace IsNot Nothing Then
                        ChangePrimaryTrace(ChildTrace)
                        Exit For
                    End If
                Next

            ElseIf OTDR.Graph.SecondaryTrace Is Trace Then
                ' A secondary trace only needs its reference cleared and the map redrawn; the tabs
                ' do not show it.
                OTDR.Graph.SecondaryTrace = Nothing
                OTDR.Map.Refresh()
            End If
            ' If no trace became primary, every curve and drawn object is removed from the graph
            ' pane, including a secondary curve that may still be loaded.
            If OTDR.Graph.PrimaryTrace Is Nothing Then
                OTDR.Graph.GraphControl.GraphPane.CurveList.Clear()
                OTDR.Graph.GraphControl.GraphPane.GraphObjList.Clear()

            End If
            ' Both X axes start again at 0, whichever trace remains.
            OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min = 0
            OTDR.Map.GraphControl.GraphPane.XAxis.Scale.Min = 0

            ' ClearTraces runs when the list is empty or no primary was found; otherwise the
            ' remaining primary trace is drawn red on both graph and map.
            If OTDR.Graph.LoadedTraces.Count = 0 Or OTDR.Graph.PrimaryTrace Is Nothing Then
                ClearTraces()
            Else
                OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Color = Color.Red
                OTDR.Graph.PrimaryTrace.Map.CurveItem.Color = Color.Red
            End If

            UpdateScopeImage()
            OTDR.SchematicTab.Refresh()
            OTDR.Graph.GraphControl.Refresh()
            OTDR.Map.GraphControl.Refresh()
            UpdateZoomScrollbar()
            ' The map's curve list is rebuilt from scratch: cleared, reinitialised, then given
            ' only the primary trace's graph curve (ZedGraph.CurveItem), so a secondary trace does
            ' not appear on the map.
            OTDR.Map.GraphControl.GraphPane.CurveList.Clear()
            OTDR.Map.New_InitializeCommon()
            If OTDR.Graph.PrimaryTrace IsNot Nothing Then
                OTDR.Map.GraphControl.GraphPane.CurveList.Add(OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Re-runs pass/fail evaluation on the primary trace first, so the threshold tab, summary,
    ''' event table, schematic and file list all redraw with the new results.
    ''' </summary>
    Public Sub ThresholdsChanged()

        EventAnalysis.RefreshPassFail(OTDR.Graph.PrimaryTrace)

        OTDR.ThresholdTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
        OTDR.SummaryTab.Refresh()
        OTDR.EventTable.Refresh()
        OTDR.SchematicTab.Refresh()

        FileList_Refresh()

    End Sub


    ''' <summary>
    ''' Maps the first selected row of ListView_EventList to the primary trace's event collection,
    ''' shifted by one: selecting the third row (Index 2) returns Events.Collection(3). Callers must
    ''' make sure a row is selected and a primary trace is loaded, since SelectedItems(0) throws on
    ''' an empty selection.
    ''' </summary>
    Private Function GetEventFromSelectedTableItem() As OTDR_Event_Class
        Dim selectedIndex As Integer = ListView_EventList.SelectedItems(0).Index + 1 'because item 0 in the list is for the pullback measurement
        Return OTDR.Graph.PrimaryTrace.Events.Collection(selectedIndex)
    End Function

    ''' <summary>
    ''' Marks the selected event as end of fiber, then reloads the primary trace so every view is
    ''' rebuilt. The path is read before ClearTraces so it is still at hand for the reload.
    ''' </summary>
    Private Sub SetEventAsEOF()
        If Not ListView_EventList.SelectedItems.Count = 0 Then
            GetEventFromSelectedTableItem.SetEndOfFiber()
            Dim tempPath = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
            LoadTelcordiaTraceFromPath(tempPath)
        End If
    End Sub

    ''' <summary>
    ''' Same clear-and-reload pattern as SetEventAsEOF, calling ToggleLaunch on the selected event.
    ''' </summary>
    Private Sub SetEventAsLaunch()
        If Not ListView_EventList.SelectedItems.Count = 0 Then
            GetEventFromSelectedTableItem.ToggleLaunch()
            Dim tempPath = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
            LoadTelcordiaTraceFromPath(tempPath)
        End If

    End Sub

    ''' <summary>
    ''' Same clear-and-reload pattern as SetEventAsEOF, calling ToggleReceive on the selected event.
    ''' </summary>
    Private Sub SetEventAsReceive()
        If Not ListView_EventList.SelectedItems.Count = 0 Then
            GetEventFromSelectedTableItem.ToggleReceive()
            Dim tempPath = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
            LoadTelcordiaTraceFromPath(tempPath)

        End If

    End Sub

    ''' <summary>
    ''' Unlike the three methods above, no clear-and-reload follows the removal here.
    ''' </summary>
    Private Sub RemoveEvent()
        If Not ListView_EventList.SelectedItems.Count = 0 Then
            GetEventFromSelectedTableItem.RemoveEvent()
        End If

    End Sub

    ''' <summary>
    ''' Pre-fills frmAddEvent with the active cursor's distance, split into a number and a unit
    ''' label, then shows the form without waiting for it.
    ''' </summary>
    Private Sub AddNewEvent()
        frmAddEvent.Text = My.Resources.str_Add_Event
        Dim DistanceString As String
        If OTDR.Graph.Cursors(0).Active Then
            DistanceString = OTDR.Graph.Cursors(0).DistanceString
        Else
            DistanceString = OTDR.Graph.Cursors(1).DistanceString
        End If
        ' The string is cut at the first of "Km", "Kf" or "Mi" found at a position above 0, tested
        ' in that order and case-sensitively; for example "1.234Km" gives Location "1.234" and
        ' unit "Km". If none matches, the whole string goes to Location and lblUnit keeps its
        ' previous text.
        Dim KmIndex = DistanceString.IndexOf("Km")
        Dim KfIndex = DistanceString.IndexOf("Kf")
        Dim MiIndex = DistanceString.IndexOf("Mi")
        If KmIndex > 0 Then
            DistanceString = DistanceString.Substring(0, KmIndex)
            frmAddEvent.lblUnit.Text = "Km"
        ElseIf KfIndex > 0 Then
            DistanceString = DistanceString.Substring(0, KfIndex)
            frmAddEvent.lblUnit.Text = "Kf"
        ElseIf MiIndex > 0 Then
            DistanceString = DistanceString.Substring(0, MiIndex)
            frmAddEvent.lblUnit.Text = "Mi"
        End If
        frmAddEvent.Location.Text = DistanceString
        frmAddEvent.Show()
    End Sub

    ''' <summary>
    ''' Writes both labels as "Cursor A = &lt;loss&gt; at &lt;distance&gt;", using N/A for all four
    ''' values when no primary trace is loaded, and bolds the label of the active cursor. Nothing
    ''' changes until OTDR and OTDR.Graph both exist.
    ''' </summary>
    Public Sub CursorLabels_Update()
        Dim CursorADist = ""
        Dim CursorALoss = ""
        Dim CursorBDist = ""
        Dim CursorBLoss = ""
        If OTDR IsNot Nothing Then
            If OTDR.Graph IsNot Nothing Then
                If OTDR.Graph.PrimaryTrace Is Nothing Then
                    CursorADist = "N/A"
                    CursorALoss = "N/A"
                    CursorBDist = "N/A"
                    CursorBLoss = "N/A"
                Else
                    CursorADist = OTDR.Graph.Cursors(0).DistanceString
                    CursorALoss = OTDR.Graph.Cursors(0).LossString
                    CursorBDist = OTDR.Graph.Cursors(1).DistanceString
                    CursorBLoss = OTDR.Graph.Cursors(1).LossString
                End If
                Label_CursorA.Text = "Cursor A = " & CursorALoss & " at " & CursorADist
                Label_CursorB.Text = "Cursor B = " & CursorBLoss & " at " & CursorBDist
                If OTDR.Graph.Cursors(0).Active Then
                    Label_CursorA.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold, GraphicsUnit.Point)
                    Label_CursorB.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
                Else
                    Label_CursorA.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
                    Label_CursorB.Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold, GraphicsUnit.Point)
                End If
                ' Each label is centred on a point 30% (A) or 70% (B) across Panel1 of
                ' SplitContainer3; with a 500-pixel panel and a 120-pixel label A, its left edge
                ' is 150 - 60 = 90. The Y position is kept.
                Dim labelPos30Percent = SplitContainer3.Panel1.Width * 0.3
                Dim labelPos70Percent = SplitContainer3.Panel1.Width * 0.7
                Dim halfLabelWidthA = Label_CursorA.Width * 0.5
                Dim halfLabelWidthB = Label_CursorB.Width * 0.5
                Label_CursorA.Location = New Point(labelPos30Percent - halfLabelWidthA, Label_CursorA.Location.Y)
                Label_CursorB.Location = New Point(labelPos70Percent - halfLabelWidthB, Label_CursorB.Location.Y)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each tab's Paint event is handed to the matching OTDR tab object, which does the drawing.
    ''' </summary>
    Private Sub Tab_Identification_Paint(sender As Object, e As PaintEventArgs) Handles Tab_Identification.Paint
        OTDR.IdentificationTab.Paint(sender, e)
    End Sub
    Private Sub Tab_Measurements_Paint(sender As Object, e As PaintEventArgs) Handles Tab_Measurements.Paint
        OTDR.MeasurementTab.Paint(sender, e)
    End Sub
    Private Sub Tab_Thresholds_Paint(sender As Object, e As PaintEventArgs) Handles Tab_Thresholds.Paint
        OTDR.ThresholdTab.Paint(sender, e)
    End Sub
    Private Sub Tab_Summary_Paint(sender As Object, e As PaintEventArgs) Handles Tab_Summary.Paint
        OTDR.SummaryTab.Paint(sender, e)
    End Sub
    Private Sub Tab_Schematic_Paint(sender As Object, e As PaintEventArgs) Handles Tab_Schematic.Paint
        OTDR.SchematicTab.Paint(sender, e)
    End Sub

    Private Sub FileList_ContextMenuStrip_Refresh_Click(sender As Object, e As EventArgs) Handles FileList_ContextMenuStrip_Refresh.Click
        FileList_Refresh()
    End Sub

    ''' <summary>
    ''' Needs exactly one selected file; the item's Name holds its path. If the file exists,
    ''' Explorer opens with it selected, and the quotes around the path keep paths with spaces
    ''' intact.
    ''' </summary>
    Private Sub FileList_ContextMenuStrip_LocateOnDisk_Click(sender As Object, e As EventArgs) Handles FileList_ContextMenuStrip_LocateOnDisk.Click
        If ListView_FileList.SelectedItems.Count = 0 Then
            MessageBox.Show(My.Resources.str_No_file_selected___, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf ListView_FileList.SelectedItems.Count > 1 Then
            MessageBox.Show(My.Resources.str_More_than_one_file_selected___, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Dim filepath = ListView_FileList.SelectedItems(0).Name
            If IO.File.Exists(filepath) Then
                Shell("explorer /select,""" & filepath & """", AppWinStyle.NormalFocus)
            End If
        End If
    End Sub

    Private Sub SelectColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectColumnsToolStripMenuItem.Click
        File_List_Column_Select.Show()
    End Sub

    Private Sub SelectDirectoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectDirectoryToolStripMenuItem.Click
        FileList_SelectDirectory()
    End Sub

    ''' <summary>
    ''' Opens the configured file directory in Explorer only if it exists; the path is quoted for
    ''' the same reason as above.
    ''' </summary>
    Private Sub OpenDirectoryInExplorerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenDirectoryInExplorerToolStripMenuItem.Click
        If IO.Directory.Exists(My.Settings.FileDirectory) Then
            Shell("explorer """ & My.Settings.FileDirectory & """", AppWinStyle.NormalFocus)
        End If

    End Sub


    ''' <summary>
    ''' Resets the shared dialog before each use: it starts in the file directory, has no
    ''' preselected name and lists only .bmp files.
    ''' </summary>
    Private Sub LTS_Init_OpenFileDialogBox()
        OpenFileDialog_LTS.InitialDirectory = My.Settings.FileDirectory
        OpenFileDialog_LTS.FileName = ""
        OpenFileDialog_LTS.Filter = My.Resources.str_Scope_File & "|*.bmp"
    End Sub
    ''' <summary>
    ''' One button both attaches and removes image 1, chosen by whether PictureBox_LTS_Image1
    ''' currently shows an image; cancelling the dialog leaves everything unchanged.
    ''' </summary>
    Private Sub Button_LTS_Image1_SelectClear_Click(sender As Object, e As EventArgs) Handles Button_LTS_Image1_SelectClear.Click
        If PictureBox_LTS_Image1.Image Is Nothing Then
            LTS_Init_OpenFileDialogBox()
            If OpenFileDialog_LTS.ShowDialog() = DialogResult.OK Then
                LTS_LoadedFile.attachImage1(OpenFileDialog_LTS.FileName)
            End If
        Else
            LTS_LoadedFile.removeImage1()
        End If

    End Sub
    ''' <summary>
    ''' Same attach-or-remove logic as the image 1 button, for image 2.
    ''' </summary>
    Private Sub Button_LTS_Image2_SelectClear_Click(sender As Object, e As EventArgs) Handles Button_LTS_Image2_SelectClear.Click
        If PictureBox_LTS_Image2.Image Is Nothing Then
            LTS_Init_OpenFileDialogBox()
            If OpenFileDialog_LTS.ShowDialog() = DialogResult.OK Then
                LTS_LoadedFile.attachImage2(OpenFileDialog_LTS.FileName)
            End If
        Else
            LTS_LoadedFile.removeImage2()
        End If

    End Sub
    Private Sub Button_LTS_ApplyHeaderToFile_Click(sender As Object, e As EventArgs) Handles Button_LTS_ApplyHeaderToFile.Click
        LTS_LoadedFile.saveHeader()
    End Sub
    ''' <summary>
    ''' Saves the loaded file's header, then copies it into every other file in the top level of the
    ''' directory whose extension is .LTS in any letter case (ToUpper makes ".lts" match). The
    ''' loaded file is skipped by exact path comparison, and a file whose loadFile returns False is
    ''' left as it is.
    ''' </summary>
    Private Sub Button_LTS_ApplyHeaderToAllFiles_Click(sender As Object, e As EventArgs) Handles Button_LTS_ApplyHeaderToAllFiles.Click
        LTS_LoadedFile.saveHeader()
        For Each path In IO.Directory.GetFiles(My.Settings.FileDirectory)
            If path <> LTS_LoadedFile.LoadedFilePath Then
                If IO.Path.GetExtension(path).ToUpper = ".LTS" Then
                    Dim ltsFile As New LTS(False)
                    If ltsFile.loadFile(path) Then
                        ltsFile.updateHeader(LTS_LoadedFile)
                        ltsFile.saveFile()
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Leaving either image-label box saves the header at once, so label edits are written without
    ''' pressing an Apply button.
    ''' </summary>
    Private Sub TextBox_LTS_Image1_Label_Leave(sender As Object, e As EventArgs) Handles TextBox_LTS_Image1_Label.Leave
        LTS_LoadedFile.saveHeader()
    End Sub
    Private Sub TextBox_LTS_Image2_Label_Leave(sender As Object, e As EventArgs) Handles TextBox_LTS_Image2_Label.Leave
        LTS_LoadedFile.saveHeader()
    End Sub

    ''' <summary>
    ''' Analyze reports through its ByRef output string. On failure the message is shown unless
    ''' output was set to Nothing; on success the file list is refreshed.
    ''' </summary>
    Public Sub Menu_Features_Bidirectional_Click(sender As Object, e As EventArgs) Handles Menu_Features_Bidirectional.Click
        Dim output As String = ""
        If Not Bidirectional_Analysis.Analyze(output) Then
            If output IsNot Nothing Then
                MessageBox.Show(output, "Error", MessageBoxButtons.OK)
            End If
        Else
            'successful merge
            FileList_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Like the bidirectional handler, except that any output text is also shown on success, under
    ''' a success caption.
    ''' </summary>
    Public Sub Menu_Features_MacroBend_Click(sender As Object, e As EventArgs) Handles Menu_Features_MacroBend.Click
        Dim output As String = ""
        If Not Macrobend_Analysis.Analyze(output) Then
            If output IsNot Nothing Then
                MessageBox.Show(output, My.Resources.str_Error, MessageBoxButtons.OK)
            End If
        Else
            If output IsNot Nothing Then
                MessageBox.Show(output, My.Resources.str_Success, MessageBoxButtons.OK)
            End If
            FileList_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Runs SetFirstEventAsLaunch on each path and calls ClearTraces after each one, so nothing
    ''' left loaded by one file carries into the next.
    ''' </summary>
    Private Sub SetFirstEventAsLaunch_Batch(ByRef traces As List(Of String))
        For Each t In traces
            SetFirstEventAsLaunch(t)
            ClearTraces()
        Next
    End Sub

    ''' <summary>
    ''' Needs a loaded primary trace. It is cleared before the batch runs on its own file and
    ''' reopened afterwards from the saved path, so the view shows the rewritten file; unlike the
    ''' Selected and Folder variants, no completion message is shown.
    ''' </summary>
    Public Sub Menu_Edit_SetLaunch_Primary_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetLaunch_Primary.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error)
            Exit Sub
        End If
        traces.Add(OTDR.Graph.PrimaryTrace.FilePath)
        reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
        ClearTraces()
        SetFirstEventAsLaunch_Batch(traces)
        LoadTelcordiaTraceFromPath(reopenTrace)

    End Sub

    ''' <summary>
    ''' Works on the .sor files selected in the file list. Clearing the current primary first and
    ''' reopening it at the end keeps the open trace in step even when it is one of the changed
    ''' files. The completion message appears even when no files were selected.
    ''' </summary>
    Public Sub Menu_Edit_SetLaunch_Selected_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetLaunch_Selected.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetSelectedItemPaths(traces, ".sor")
        SetFirstEventAsLaunch_Batch(traces)
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Same as the Selected variant, but takes every .sor item in the file list.
    ''' </summary>
    Public Sub Menu_Edit_SetLaunch_Folder_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetLaunch_Folder.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetAllItemPaths(traces, ".sor")
        SetFirstEventAsLaunch_Batch(traces)
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Runs SetLastEventAsReceive on each path, with ClearTraces after each file.
    ''' </summary>
    Private Sub SetLastEventAsReceive_Batch(ByRef traces As List(Of String))
        For Each t In traces
            SetLastEventAsReceive(t)
            ClearTraces()
        Next
    End Sub

    ''' <summary>
    ''' Receive counterpart of the primary-trace launch handler: needs a loaded primary trace and
    ''' reopens it afterwards without a completion message.
    ''' </summary>
    Public Sub Menu_Edit_SetReceive_Primary_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetReceive_Primary.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)

        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error)
            Exit Sub
        End If
        reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
        traces.Add(OTDR.Graph.PrimaryTrace.FilePath)
        ClearTraces()
        SetLastEventAsReceive_Batch(traces)
        LoadTelcordiaTraceFromPath(reopenTrace)

    End Sub

    ''' <summary>
    ''' Receive counterpart of the Selected launch handler, for the selected .sor files.
    ''' </summary>
    Public Sub Menu_Edit_SetReceive_Selected_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetReceive_Selected.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetSelectedItemPaths(traces, ".sor")
        SetLastEventAsReceive_Batch(traces)
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Receive counterpart of the Folder launch handler, for every .sor item in the list.
    ''' </summary>
    Public Sub Menu_Edit_SetReceive_Folder_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetReceive_Folder.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetAllItemPaths(traces, ".sor")
        SetLastEventAsReceive_Batch(traces)
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Sets both launch and receive in one call per file, with ClearTraces after each file.
    ''' </summary>
    Private Sub SetFirstEventAsLaunchAndLastEventAsReceive_Batch(ByRef traces As List(Of String))
        For Each t In traces
            SetFirstEventAsLaunchAndLastEventAsReceive(t)
            ClearTraces()
        Next
    End Sub

    ''' <summary>
    ''' Launch-and-receive version of the primary-trace handler, with the same clear, process and
    ''' reopen order.
    ''' </summary>
    Public Sub Menu_Edit_SetLaunchReceive_Primary_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetLaunchReceive_Primary.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error)
            Exit Sub
        End If
        reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
        traces.Add(OTDR.Graph.PrimaryTrace.FilePath)
        ClearTraces()
        SetFirstEventAsLaunchAndLastEventAsReceive_Batch(traces)
        LoadTelcordiaTraceFromPath(reopenTrace)
    End Sub

    ''' <summary>
    ''' Launch-and-receive version of the Selected handler.
    ''' </summary>
    Public Sub Menu_Edit_SetLaunchReceive_Selected_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetLaunchReceive_Selection.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetSelectedItemPaths(traces, ".sor")
        SetFirstEventAsLaunchAndLastEventAsReceive_Batch(traces)
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Launch-and-receive version of the Folder handler.
    ''' </summary>
    Public Sub Menu_Edit_SetLaunchReceive_Folder_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetLaunchReceive_Folder.Click
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetAllItemPaths(traces, ".sor")
        SetFirstEventAsLaunchAndLastEventAsReceive_Batch(traces)
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Assigns a new TestStandardClass built from st rather than st itself, so the trace never
    ''' holds the same instance the menu handlers pass in. Save runs before ClearTraces so the
    ''' change is written, and the reload then rebuilds every view from the file.
    ''' </summary>
    Public Sub SetTestStandard_PrimaryTrace(st As TestStandardClass)
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Error)
            Exit Sub
        End If

        OTDR.Graph.PrimaryTrace.TestStandard = New TestStandardClass(st)
        OTDR.Graph.PrimaryTrace.Save()

        Dim reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
        ClearTraces()
        LoadTelcordiaTraceFromPath(reopenTrace)
    End Sub

    ''' <summary>
    ''' Each selected .sor file in turn is loaded as the primary trace, given its own new standard
    ''' object, saved and cleared. The previous primary trace is reopened at the end.
    ''' </summary>
    Public Sub SetTestStandard_Selection(st As TestStandardClass)
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If

        FileList_GetSelectedItemPaths(traces, ".sor")
        For Each t In traces
            LoadTelcordiaTraceFromPath(t)
            OTDR.Graph.PrimaryTrace.TestStandard = New TestStandardClass(st)
            OTDR.Graph.PrimaryTrace.Save()
            ClearTraces()
        Next
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Same per-file load, assign, save and clear loop as SetTestStandard_Selection, over every
    ''' .sor item in the file list.
    ''' </summary>
    Public Sub SetTestStandard_Folder(st As TestStandardClass)
        Dim reopenTrace As String = Nothing
        Dim traces As New List(Of String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            reopenTrace = OTDR.Graph.PrimaryTrace.FilePath
            ClearTraces()
        End If
        FileList_GetAllItemPaths(traces, ".sor")
        For Each t In traces
            LoadTelcordiaTraceFromPath(t)
            OTDR.Graph.PrimaryTrace.TestStandard = New TestStandardClass(st)
            OTDR.Graph.PrimaryTrace.Save()
            ClearTraces()
        Next
        If reopenTrace IsNot Nothing Then
            LoadTelcordiaTraceFromPath(reopenTrace)
        End If
        MessageBox.Show(My.Resources.str_Complete, My.Resources.str_Success)
    End Sub

    ''' <summary>
    ''' Each of these handlers passes one predefined standard object to
    ''' SetTestStandard_PrimaryTrace; a new menu entry needs only another handler of this form.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Primary_ANSI_TIA_568_3_E_2022_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_ANSI_TIA_568_3_E_2022.Click
        SetTestStandard_PrimaryTrace(STANDARD_ANSI_TIA_568_3_E_2022)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_ISO_IEC_14763_3_2014_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_ISO_IEC_14763_3_2014.Click
        SetTestStandard_PrimaryTrace(STANDARD_ISO_IEC_14763_3_2014)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_ISO_IEC_11801_2017_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_ISO_IEC_11801_2017.Click
        SetTestStandard_PrimaryTrace(STANDARD_ISO_IEC_11801_2017)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_EN_50173_2018_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_EN_50173_2018.Click
        SetTestStandard_PrimaryTrace(STANDARD_EN_50173_2018)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_1G_SX_OM1_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_1G_SX_OM1.Click
        SetTestStandard_PrimaryTrace(STANDARD_1G_SX_OM1)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_1G_SX_OM2_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_1G_SX_OM2.Click
        SetTestStandard_PrimaryTrace(STANDARD_1G_SX_OM2)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_1G_LX_OMX_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_1G_LX_OMX.Click
        SetTestStandard_PrimaryTrace(STANDARD_1G_LX_OMX)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_10G_S_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_10G_S_OM3.Click
        SetTestStandard_PrimaryTrace(STANDARD_10G_S_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_10G_S_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_10G_S_OM4.Click
        SetTestStandard_PrimaryTrace(STANDARD_10G_S_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_10G_LX4_OMX_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_10G_LX4_OMX.Click
        SetTestStandard_PrimaryTrace(STANDARD_10G_LX4_OMX)
    End Sub

End Class
