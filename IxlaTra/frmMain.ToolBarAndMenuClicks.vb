' Handles the main form's toolbar and menu commands and keeps their controls in step with the
' loaded OTDR trace. Toolbar clicks reach MainToolBarClickHandler, which routes by the selected
' tab to a handler for that instrument. The OTDR handler then picks an action by the clicked
' item's position on the strip. The handlers share state through My.Settings, OTDR.Graph and its
' primary trace, the two shared file dialogs and the serial port. After changing a setting or
' trace data they refresh the graph, cursors, map or measurement tab. Unit changes and
' analysis-mode changes reload traces instead of converting the plotted points in place.
Imports IxlaTra.CustomUnits
Imports ZedGraph
Imports System.Threading


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Brings the event buttons and context-menu labels in line with the selected event. Each
    ''' button is enabled only when the matching canThisEventBe... check allows it. Labels switch
    ''' between "Set" and "Clear" from the event's current flag, so one control toggles the flag
    ''' both ways. The menu items get new text here but are not enabled or disabled. A null event
    ''' leaves every control as it was.
    ''' </summary>
    Public Sub UpdateEventTableButtonsAndContextMenu(ByVal e As OTDR_Event_Class)
        If e IsNot Nothing Then
            If canThisEventBeSetAsEnd(e) Then
                Button_SetEventAsEOF.Enabled = True
            Else
                Button_SetEventAsEOF.Enabled = False
            End If
            If canThisEventBeRemoved(e) Then
                Button_RemoveEvent.Enabled = True
            Else
                Button_RemoveEvent.Enabled = False
            End If
            If canThisEventBeSetAsLaunch(e) Then
                Button_EventSetLaunch.Enabled = True
            Else
                Button_EventSetLaunch.Enabled = False
            End If
            If canThisEventBeSetAsReceive(e) Then
                Button_EventSetReceive.Enabled = True
            Else
                Button_EventSetReceive.Enabled = False
            End If

            ' Both the menu item and the button get the same text, so the two stay interchangeable
            ' for the end flag. Launch and receive below follow the same pattern.
            If e.Flags.EOF Then
                SetEndEvent_ToolStripMenuItem.Text = My.Resources.str_Clear_End
                Button_SetEventAsEOF.Text = My.Resources.str_Clear_End
            Else
                SetEndEvent_ToolStripMenuItem.Text = My.Resources.str_Set_as_End
                Button_SetEventAsEOF.Text = My.Resources.str_Set_as_End
            End If
            If e.Flags.Launch Then
                SetLaunch_ToolStripMenuItem.Text = My.Resources.str_Clear_Launch
                Button_EventSetLaunch.Text = My.Resources.str_Clear_Launch
            Else
                SetLaunch_ToolStripMenuItem.Text = My.Resources.str_Set_as_Launch_Fiber
                Button_EventSetLaunch.Text = My.Resources.str_Set_as_Launch_Fiber
            End If
            If e.Flags.Receive Then
                SetReceive_ToolStripMenuItem.Text = My.Resources.str_Clear_Receive
                Button_EventSetReceive.Text = My.Resources.str_Clear_Receive
            Else
                SetReceive_ToolStripMenuItem.Text = My.Resources.str_Set_as_Receive_Fiber
                Button_EventSetReceive.Text = My.Resources.str_Set_as_Receive_Fiber
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes the trace at tracePath the primary trace, loading it only when nothing is loaded or
    ''' another file is primary. It then flags two events.
    ''' </summary>
    Public Sub SetFirstEventAsLaunchAndLastEventAsReceive(ByVal tracePath As String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            If tracePath <> OTDR.Graph.PrimaryTrace.FilePath Then
                LoadTelcordiaTraceFromPath(tracePath)
            End If
        Else
            LoadTelcordiaTraceFromPath(tracePath)
        End If

        ' An Integer in an If condition converts to Boolean, so this block runs only when the
        ' collection holds at least one event.
        If OTDR.Graph.PrimaryTrace.Events.Collection.Count Then
            Dim launchEvent As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection.Item(1)
            ' Only events carrying the Span flag are changed. Any other event at this position is
            ' left unflagged.
            If launchEvent.Flags.Span Then
                launchEvent.SetLaunch()
            End If

            ' Taken at index Count - 1. With 5 events this is Item(4).
            Dim receiveEvent As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection.Item(OTDR.Graph.PrimaryTrace.Events.Collection.Count - 1)
            If receiveEvent.Flags.Span Then
                receiveEvent.SetReceive()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same load-if-needed step as SetFirstEventAsLaunchAndLastEventAsReceive, but it only sets the
    ''' launch flag on the event at index 1.
    ''' </summary>
    Public Sub SetFirstEventAsLaunch(ByVal tracePath As String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            If tracePath <> OTDR.Graph.PrimaryTrace.FilePath Then
                LoadTelcordiaTraceFromPath(tracePath)
            End If
        Else
            LoadTelcordiaTraceFromPath(tracePath)
        End If

        If OTDR.Graph.PrimaryTrace.Events.Collection.Count Then
            Dim launchEvent As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection.Item(1)
            If launchEvent.Flags.Span Then
                launchEvent.SetLaunch()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same load-if-needed step, but it only sets the receive flag on the event at index Count - 1.
    ''' </summary>
    Public Sub SetLastEventAsReceive(ByVal tracePath As String)
        If OTDR.Graph.PrimaryTrace IsNot Nothing Then
            If tracePath <> OTDR.Graph.PrimaryTrace.FilePath Then
                LoadTelcordiaTraceFromPath(tracePath)
            End If
        Else
            LoadTelcordiaTraceFromPath(tracePath)
        End If

        If OTDR.Graph.PrimaryTrace.Events.Collection.Count Then
            Dim receiveEvent As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection.Item(OTDR.Graph.PrimaryTrace.Events.Collection.Count - 1)
            If receiveEvent.Flags.Span Then
                receiveEvent.SetReceive()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the connection tooltip for 5000 ms so that it ends at the left edge of the connection
    ''' status button. The text is measured line by line, and the widest line sets how far left the
    ''' tooltip starts.
    ''' </summary>
    Public Sub UpdateConnectionToolTip(ByVal Text As String, ByVal x As Integer, ByVal y As Integer)
        Dim g As Graphics = Me.CreateGraphics
        Dim tipFont As New Font("Ariel", 8, FontStyle.Regular)
        Dim tipSize As SizeF = g.MeasureString(Text, tipFont)
        Dim lines() As String = Text.Split(ControlChars.Cr)
        If lines.Length > 0 Then
            Dim max
            max = 0
            For i = 0 To lines.Length - 1
                tipSize = g.MeasureString(lines(i), tipFont)
                If tipSize.Width > max Then
                    max = tipSize.Width
                End If
            Next
            tipSize.Width = max
        End If
        ' The font and graphics object are released before the tooltip is shown, since only the
        ' measured width is needed afterwards.
        tipFont.Dispose()
        g.Dispose()
        ToolTip_Connection.Show(Text, Me, New Point(TSB_ConnectionStatus.Bounds.X - tipSize.Width, y), 5000)
    End Sub

    ''' <summary>
    ''' Same placement as UpdateConnectionToolTip, with the display time passed in by the caller in
    ''' milliseconds.
    ''' </summary>
    Public Sub UpdateConnectionToolTip2(ByVal Text As String, ByVal x As Integer, ByVal y As Integer, ByVal time As Integer)
        Dim g As Graphics = Me.CreateGraphics
        Dim tipFont As New Font("Ariel", 8, FontStyle.Regular)
        Dim tipSize As SizeF = g.MeasureString(Text, tipFont)
        Dim lines() As String = Text.Split(ControlChars.Cr)
        If lines.Length > 0 Then
            Dim max
            max = 0
            For i = 0 To lines.Length - 1
                tipSize = g.MeasureString(lines(i), tipFont)
                If tipSize.Width > max Then
                    max = tipSize.Width
                End If
            Next
            tipSize.Width = max
        End If
        tipFont.Dispose()
        g.Dispose()
        ' When ToolTip_Connection.Active is set, the current tip is hidden first, so the new text
        ' and timer replace it.
        If ToolTip_Connection.Active Then
            ToolTip_Connection.Hide(Me)
        End If
        ToolTip_Connection.Show(Text, Me, New Point(TSB_ConnectionStatus.Bounds.X - (tipSize.Width), y), time)
    End Sub

    Public Sub HideConnectionToolTip()
        ToolTip_Connection.Hide(Me)
    End Sub


#Region "Main ToolBar & Menu"


#Region "OTDR"

    ''' <summary>
    ''' Picks the action by the clicked item's index on MainToolStrip: 0 open, 1 print, 2 print
    ''' preview, 3 header. Moving items on the strip changes which action runs. Items at other
    ''' positions do nothing here; for example, the loss-mode, unit and zoom buttons are wired
    ''' through their own Handles clauses.
    ''' </summary>
    Public Sub OTDR_ToolBarClickHandler(ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        If MainToolStrip.Items.Item(0).Equals(e.ClickedItem) Then 'Open
            OTDR_ToolBarClick_Open()
        ElseIf MainToolStrip.Items.Item(1).Equals(e.ClickedItem) Then 'Print
            OTDR_ToolBarClick_Print()
        ElseIf MainToolStrip.Items.Item(2).Equals(e.ClickedItem) Then 'Print Preview
            OTDR_PrintPreview()
        ElseIf MainToolStrip.Items.Item(3).Equals(e.ClickedItem) Then 'Header
            OTDR_ToolBarClick_Header()
        End If
    End Sub

    Public Sub OTDR_ToolBarClick_Open()
        FileList_SelectDirectory()
    End Sub

    Public Sub OTDR_ToolBarClick_Print()
        ' Passes False and Nothing, the same arguments Menu_File_PrintBatch_Click gives LTS_Print.
        OTDR_Print(False, Nothing)
    End Sub

    Public Sub OTDR_ToolBarClick_PrintPreview()

    End Sub

    ''' <summary>
    ''' Warns when no trace is loaded. The header editor opens only when the primary trace has both
    ''' a header and a file path; otherwise the click silently does nothing.
    ''' </summary>
    Public Sub OTDR_ToolBarClick_Header()
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            MessageBox.Show(My.Resources.str_No_trace_loaded, My.Resources.str_Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            If OTDR.Graph.PrimaryTrace.Header IsNot Nothing AndAlso OTDR.Graph.PrimaryTrace.FilePath IsNot Nothing Then
                Form_TelcordiaHeaderEditor.Show()
            End If
        End If
    End Sub

    Public Sub OTDR_ToolBarClick_VI()

    End Sub

    ''' <summary>
    ''' The three loss-mode handlers work as one radio group. Each stores its mode string in
    ''' My.Settings.LossMode and checks only its own button. It then redraws the cursors, the graph
    ''' and the measurement tab so the readouts use the new mode. Unlike the analysis-mode handlers,
    ''' these do not call My.Settings.Save.
    ''' </summary>
    Public Sub OTDR_ToolBarClick_LossMode_Hide(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_LossMode_Hide.Click
        My.Settings.LossMode = "DbPerKm"
        TSB_LossMode_Hide.CheckState = CheckState.Checked
        TSB_LossMode_Splice.CheckState = CheckState.Unchecked
        TSB_LossMode_LSA.CheckState = CheckState.Unchecked
        OTDR.Graph.Refresh_Cursors()
        OTDR.Graph.GraphControl.Refresh()
        OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
    End Sub

    Public Sub OTDR_ToolBarClick_LossMode_Splice(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_LossMode_Splice.Click
        My.Settings.LossMode = "Splice"
        TSB_LossMode_Hide.CheckState = CheckState.Unchecked
        TSB_LossMode_Splice.CheckState = CheckState.Checked
        TSB_LossMode_LSA.CheckState = CheckState.Unchecked
        OTDR.Graph.Refresh_Cursors()
        OTDR.Graph.GraphControl.Refresh()
        OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
    End Sub

    Public Sub OTDR_ToolBarClick_LossMode_LSA(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_LossMode_LSA.Click
        My.Settings.LossMode = "LSA"
        TSB_LossMode_Hide.CheckState = CheckState.Unchecked
        TSB_LossMode_Splice.CheckState = CheckState.Unchecked
        TSB_LossMode_LSA.CheckState = CheckState.Checked
        OTDR.Graph.Refresh_Cursors()
        OTDR.Graph.GraphControl.Refresh()
        OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)
    End Sub

    ''' <summary>
    ''' Does nothing until a curve is plotted, and swallows the key so the box cannot be edited.
    ''' Enter applies the typed offset. KeyUp is handled too: under Mono, Enter closes the drop-down
    ''' before KeyDown is raised. A second call with the same offset changes nothing.
    ''' </summary>
    Public Sub OTDR_ToolBarClick_DBOffset(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TSB_DBOffset_Box.KeyDown, TSB_DBOffset_Box.KeyUp
        ' With no curve plotted there is no trace to shift. SuppressKeyPress also stops the
        ' keystroke from reaching the box.
        If OTDR.Graph.GraphControl.GraphPane.CurveList.Count = 0 Then
            e.SuppressKeyPress = True
            Exit Sub
        End If

        If e.KeyCode = Keys.Enter Then
            Dim newOffset As Single
            Try
                ' The text is converted to Single by implicit conversion. Non-numeric text throws,
                ' and the handler shows a message and returns.
                newOffset = TSB_DBOffset_Box.Text
            Catch ex As Exception
                MessageBox.Show(My.Resources.str_Please_enter_only_numbers_in_the_offset_field)
                Exit Sub
            End Try

            Dim newOffsetSingle As Single = newOffset
            ' Applies the offset when it is zero or differs from the trace's stored offset. Typing
            ' 0 always runs the block; with a stored offset of 0 the delta is 0, so only the
            ' refresh has an effect.
            If newOffsetSingle = 0 OrElse (newOffsetSingle <> 0 AndAlso newOffsetSingle <> CSng(OTDR.Graph.PrimaryTrace.dBOffset)) Then
                Dim delta As Single
                ' Only the difference is applied, because the plotted points already include the
                ' old offset. Going from an offset of 1.0 to 3.5 gives a delta of 2.5, added to
                ' every point's Y.
                delta = newOffset - CSng(OTDR.Graph.PrimaryTrace.dBOffset)

                OTDR.Graph.PrimaryTrace.dBOffset = newOffset
                TSB_DBOffset_Box.Text = newOffset

                ' The primary trace's curve is found in CurveList by its file path, which is the
                ' curve's label.
                For i As Integer = 0 To OTDR.Graph.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath).Points.Count - 1
                    OTDR.Graph.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath).Points(i).Y += delta
                Next

                For Each curve As CurveItem In OTDR.Graph.GraphControl.GraphPane.CurveList
                    ' Event-marker curves are recognised by a label that equals "EventMarkerType"
                    ' once its last character is removed. They get the same delta so the markers
                    ' stay on the shifted trace.
                    If curve.Label.Text.Substring(0, curve.Label.Text.Length - 1) = "EventMarkerType" Then
                        For i As Integer = 0 To curve.NPts - 1
                            curve.Points(i).Y += delta
                        Next
                    End If
                Next

                ' Both the graph and the map are refreshed, since both draw the trace's Y values.
                OTDR.Graph.Refresh()
                OTDR.Map.Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The three unit handlers call ChangeDistanceUnit only when the unit actually changes, because
    ''' each change reloads every trace.
    ''' </summary>
    Public Sub OTDR_ToolBarClick_UnitKM(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Unit_Km.Click
        Dim oldUnit As UoM.Unit = UoM.GetCurrent

        If oldUnit <> UoM.Unit.KILOMETERS Then
            ChangeDistanceUnit(oldUnit, UoM.Unit.KILOMETERS)
        End If
    End Sub

    Public Sub OTDR_ToolBarClick_UnitKF(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Unit_Kf.Click
        Dim oldUnit As UoM.Unit = UoM.GetCurrent

        If oldUnit <> UoM.Unit.KILOFEET Then
            ChangeDistanceUnit(oldUnit, UoM.Unit.KILOFEET)
        End If
    End Sub

    Public Sub OTDR_ToolBarClick_UnitMI(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Unit_Mi.Click
        Dim oldUnit As UoM.Unit = UoM.GetCurrent

        If oldUnit <> UoM.Unit.MILES Then
            ChangeDistanceUnit(oldUnit, UoM.Unit.MILES)
        End If
    End Sub

    ''' <summary>
    ''' Makes newUnit the current unit, ticks its toolbar item and reloads the loaded traces, so the
    ''' graph, cursors, tables and events are built again in the new unit.
    ''' </summary>
    Public Sub ChangeDistanceUnit(ByVal oldUnit As UoM.Unit, ByVal newUnit As UoM.Unit)
        UoM.SetTo(newUnit)
        TSB_Unit_Km.Checked = (newUnit = UoM.Unit.KILOMETERS)
        TSB_Unit_Kf.Checked = (newUnit = UoM.Unit.KILOFEET)
        TSB_Unit_Mi.Checked = (newUnit = UoM.Unit.MILES)

        ' The points are built in the trace file's own distance unit, and ChangePrimaryTrace takes
        ' the unit from it, so each trace is given the new unit before it is saved and reloaded.
        Dim unitCode As String = "mt"
        ' "mt" is the default and stands for kilometres. The kilofeet and miles choices override
        ' it.
        If newUnit = UoM.Unit.KILOFEET Then unitCode = "kf"
        If newUnit = UoM.Unit.MILES Then unitCode = "mi"
        Dim paths As New List(Of String)
        For Each t As OTDR_Trace_Class In OTDR.Graph.LoadedTraces
            paths.Add(t.FilePath)
            t.DistanceUnit = unitCode
        Next
        ' With no loaded traces nothing is reloaded. The unit and check marks have already been
        ' switched above.
        If paths.Count = 0 Then Exit Sub
        ' List.Remove returns True only when the path was present. The primary path is then moved
        ' to the front, so it is the first trace reloaded.
        If OTDR.Graph.PrimaryTrace IsNot Nothing AndAlso paths.Remove(OTDR.Graph.PrimaryTrace.FilePath) Then
            paths.Insert(0, OTDR.Graph.PrimaryTrace.FilePath)
        End If
        ' All traces are cleared before any is reloaded, so none is drawn twice.
        ClearTraces()
        For Each path As String In paths
            LoadTelcordiaTraceFromPath(path)
        Next
        ' Reloading can assign new curve colours, so each file-list entry that is loaded again is
        ' recoloured to match its curve. Curves are found by the item's name.
        For Each i As ListViewItem In ListView_FileList.Items
            If OTDR.Graph.LoadedTraces.Contains(i.Name) Then i.ForeColor = OTDR.Graph.GraphControl.GraphPane.CurveList(i.Name).Color
        Next
    End Sub

    ''' <summary>
    ''' Each zoom button passes the same factor as both arguments of ChangeZoom.
    ''' </summary>
    Public Sub OTDR_ToolBarClick_Zoom1x(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Zoom_1x.Click
        ChangeZoom(1, 1)
    End Sub

    Public Sub OTDR_ToolBarClick_Zoom2x(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Zoom_2x.Click
        ChangeZoom(2, 2)
    End Sub

    Public Sub OTDR_ToolBarClick_Zoom4x(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Zoom_4x.Click
        ChangeZoom(4, 4)
    End Sub

    Public Sub OTDR_ToolBarClick_Zoom8x(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Zoom_8x.Click
        ChangeZoom(8, 8)
    End Sub

    Public Sub OTDR_ToolBarClick_Zoom16x(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Zoom_16x.Click
        ChangeZoom(16, 16)
    End Sub

#End Region

    ''' <summary>
    ''' Tab 0 is OTDR, 1 OSA and 2 LTS. A click on any other tab is ignored.
    ''' </summary>
    Public Sub MainToolBarClickHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MainToolStrip.ItemClicked
        If Tab_Control.SelectedIndex = 0 Then       'OTDR
            OTDR_ToolBarClickHandler(e)
        ElseIf Tab_Control.SelectedIndex = 1 Then   'OSA
            OSA_ToolBarClickHandler(e)
        ElseIf Tab_Control.SelectedIndex = 2 Then   'LTS
            LTS_ToolBarClickHandler(e)
        End If
    End Sub

    Public Sub Menu_Features_FileTransfer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Features_FileTransfer.Click
        File_Selection_Interface.Show()
    End Sub

    ''' <summary>
    ''' Deletes the stored report logo if there is one. The success message appears even when no
    ''' logo file existed.
    ''' </summary>
    Public Sub Menu_Features_ClearReportLogo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Features_ClearReportLogo.Click
        Dim filepath As String
        filepath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\logo"
        If IO.File.Exists(filepath) Then
            IO.File.Delete(filepath)
        End If
        MessageBox.Show(My.Resources.str_Success, My.Resources.str_Success, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub Menu_Features_IDGenerator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Features_IDGenerator.Click
        Dim generator As New Form_Fiber_ID_Generation
        generator.Show()
    End Sub

    Public Sub Menu_Features_ReportLogo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Features_ReportLogo.Click
        OpenFileDialog1.InitialDirectory = My.Settings.FileDirectory
        ' OpenFileDialog1 is shared with the script-loading handler, so the initial folder, filter
        ' and file name are set again before each use.
        OpenFileDialog1.Filter = My.Resources.str_Image_Files & "|*.bmp;*.png;*.jpg;*.jpeg;" & "|All Files|*.*"
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                ' Loading the file as a Bitmap rejects anything that is not a readable image
                ' before it is copied. The bitmap is disposed at once so the source file is not
                ' kept open.
                Dim test As New Bitmap(OpenFileDialog1.FileName)
                test.Dispose()
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            If Not IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\") Then
                IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\")
            End If
            Dim filepath As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Logo\logo"
            ' File.Copy without the overwrite flag throws when the target exists, so any old logo
            ' is deleted first. The copy keeps a fixed name without an extension, whatever the
            ' source format was.
            If IO.File.Exists(filepath) Then
                IO.File.Delete(filepath)
            End If
            IO.File.Copy(OpenFileDialog1.FileName, filepath)
        End If
    End Sub

    ''' <summary>
    ''' Starts the simulator from the application folder, passing the connection's port name as its
    ''' argument. Before that it writes one byte to the port if it is open, then disconnects. The
    ''' form is minimised while the simulator runs, and the handler returns only after the simulator
    ''' process has exited, when the form is restored.
    ''' </summary>
    Public Sub Menu_Features_Simulator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Features_Simulator.Click
        Dim p As New Process
        Dim path = Application.StartupPath
        Dim arg = Connection.PortName
        path = path & "\sim.exe"
        If Not IO.File.Exists(path) Then
            MessageBox.Show(My.Resources.str_Could_not_find_the_simulator_files, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If SerialPort1.IsOpen Then
            SerialPort1.Write(New Byte() {100}, 0, 1)
        End If
        Disconnect(False)

        p = System.Diagnostics.Process.Start(path, arg)
        p.WaitForInputIdle(1000)
        WindowState = FormWindowState.Minimized
        My.Application.DoEvents()
        Do While Not p.HasExited

        Loop
        WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' The two analysis-mode handlers form a radio pair. The choice is saved at once, then the file
    ''' list and primary trace are rebuilt so the results reflect the selected mode.
    ''' </summary>
    Public Sub Menu_Settings_AnalysisMode_Certification_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Settings_AnalysisMode_Certification.Click
        My.Settings.AnalysisMode_Certification = True
        Menu_Settings_AnalysisMode_Certification.CheckState = CheckState.Checked
        Menu_Settings_AnalysisMode_TroubleShooting.CheckState = CheckState.Unchecked
        My.Settings.Save()

        FileList_Refresh()
        OTDR.ReloadPrimaryTrace()
    End Sub

    Public Sub Menu_Settings_AnalysisMode_TroubleShooting_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Settings_AnalysisMode_TroubleShooting.Click
        My.Settings.AnalysisMode_Certification = False
        Menu_Settings_AnalysisMode_Certification.CheckState = CheckState.Unchecked
        Menu_Settings_AnalysisMode_TroubleShooting.CheckState = CheckState.Checked
        My.Settings.Save()

        FileList_Refresh()
        OTDR.ReloadPrimaryTrace()
    End Sub

    ''' <summary>
    ''' The two cursor-snap handlers form a radio pair stored in GraphLeftClickSnap and saved
    ''' immediately.
    ''' </summary>
    Public Sub Menu_Settings_GraphCursorSnap_ClickOnce_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Settings_GraphCursorSnap_ClickOnce.Click
        My.Settings.GraphLeftClickSnap = True
        Menu_Settings_GraphCursorSnap_ClickOnce.CheckState = CheckState.Checked
        Menu_Settings_GraphCursorSnap_ClickHold.CheckState = CheckState.Unchecked
        My.Settings.Save()
    End Sub

    Public Sub Menu_Settings_GraphCursorSnap_ClickHold_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Settings_GraphCursorSnap_ClickHold.Click
        My.Settings.GraphLeftClickSnap = False
        Menu_Settings_GraphCursorSnap_ClickOnce.CheckState = CheckState.Unchecked
        Menu_Settings_GraphCursorSnap_ClickHold.CheckState = CheckState.Checked
        My.Settings.Save()
    End Sub

    Public Sub Menu_File_Open_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Open.Click
        OTDR_ToolBarClick_Open()
    End Sub

    Public Sub Menu_File_Print_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Print.Click
        Print()
    End Sub

    Public Sub Menu_File_PrintPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_PrintPreview.Click
        PrintPreview()
    End Sub

    ''' <summary>
    ''' Batch printing depends on the active tab. For LTS it needs at least one selected file in the
    ''' list; otherwise nothing is printed.
    ''' </summary>
    Public Sub Menu_File_PrintBatch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_PrintBatch.Click
        If Tab_Control.SelectedIndex = 0 Then       'OTDR
            OTDR_PrintBatch()
        ElseIf Tab_Control.SelectedIndex = 1 Then   'OSA
            OSA_Print()
        ElseIf Tab_Control.SelectedIndex = 2 Then   'LTS
            If ListView_FileList.SelectedItems.Count = 0 Then
                Exit Sub
            Else
                LTS_Print(False, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Export is routed by the active tab, the same way as batch printing.
    ''' </summary>
    Public Sub Menu_File_Export_CSV(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_ExportCSV.Click
        If Tab_Control.SelectedIndex = 0 Then       'OTDR
            OTDR_ExportCSV()
        ElseIf Tab_Control.SelectedIndex = 1 Then   'OSA

        ElseIf Tab_Control.SelectedIndex = 2 Then   'LTS
            LTS_ExportCSV()
        End If
    End Sub

    ''' <summary>
    ''' SaveFileDialog1 gets the .tls extension and filter before each use. Menu and toolbar buttons
    ''' both reach this handler through its Handles clause.
    ''' </summary>
    Public Sub TLS_SaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_SaveScript.Click, TSB_TLS_SaveAsButton.Click
        SaveFileDialog1.DefaultExt = ".tls"
        SaveFileDialog1.Filter = "TLS Script File|*.tls"

        SaveFileDialog1.InitialDirectory = My.Settings.FileDirectory
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveScripts(SaveFileDialog1.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Resets OpenFileDialog1's extension and filter to scripts, since the logo handler leaves an
    ''' image filter on it.
    ''' </summary>
    Public Sub TLS_Load_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_LoadScript.Click, TSB_TLS_LoadButton.Click
        OpenFileDialog1.DefaultExt = ".tls"
        OpenFileDialog1.Filter = "TLS Script File|*.tls"
        OpenFileDialog1.InitialDirectory = My.Settings.FileDirectory
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            LoadScripts(OpenFileDialog1.FileName)
        End If
    End Sub

    ''' <summary>
    ''' After the user confirms, the main script box and all three sub-script boxes are emptied. No
    ''' script file is touched.
    ''' </summary>
    Public Sub TLS_Clear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_ClearScript.Click, TSB_TLS_ClearButton.Click
        If MessageBox.Show("Are you sure you want to clear the current script? Any unsaved changes will be lost.", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.Yes Then
            TLS_Script_TextBox.Clear()
            TLS_Sub1_TextBox.Clear()
            TLS_Sub2_TextBox.Clear()
            TLS_Sub3_TextBox.Clear()
        End If
    End Sub

    Public Sub Menu_File_Exit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_File_Exit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Toggles the help window, and the menu text is set to name the next action. Activate gives
    ''' focus back to the main form after the window appears.
    ''' </summary>
    Public Sub Menu_Help_Tutorial_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Help_Tutorial.Click
        If frmTutorialWindow.Visible Then
            Menu_Help_Tutorial.Text = "Show Dynamic Help Window"
            frmTutorialWindow.Close()
        Else
            Menu_Help_Tutorial.Text = "Hide Dynamic Help Window"
            frmTutorialWindow.Show()
            Activate()
        End If
    End Sub

    ''' <summary>
    ''' Suspends the connection manager thread while the resource upload window is opened. Messages
    ''' are pumped while the suspend request is still pending. The thread is resumed once Show
    ''' returns.
    ''' </summary>
    Public Sub Menu_Help_LoadResourceFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Help_LoadResourceFiles.Click
        If ConnectionManagerThread IsNot Nothing Then
            ConnectionManagerThread.Suspend()
            While ConnectionManagerThread.ThreadState = System.Threading.ThreadState.SuspendRequested
                My.Application.DoEvents()
            End While
        End If

        UploadResourcesUI.Show()

        If ConnectionManagerThread IsNot Nothing Then
            ConnectionManagerThread.Resume()
        End If
    End Sub

    Public Sub Menu_Help_7000AFirmwareUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Help_7000AFirmwareUpdate.Click
        Dim UI As New _7000A_FirmwareUpgradeUI
        ' The battery-level packet is created before the model check so it is ready for the query
        ' below.
        Dim pkt As New File_Selection_Interface.Packet(File_Selection_Interface.Packet.CV7000A_Comm_Array.BATTERY_LEVEL_CMD)

        ' The port is opened if needed, with a 100 ms pause before any traffic is sent.
        If Not SerialPort1.IsOpen() Then
            SerialPort1.Open()
            Thread.Sleep(100)
        End If

        ' The battery is checked only for one instrument model at or above a minimum firmware
        ' version number. Other instruments go straight to the upgrade window.
        If Connection.InstrumentModel = "WELSAVO OVR Bobcat II (OTDR)" And Connection.InstrumentVersion >= 1000400 Then
            SerialPort1.Write(New Byte() {&HA7}, 0, 1)
            pkt.Read(SerialPort1, Nothing, 0)
            ' The level is built from the first two data bytes of the reply. A level of 50 or
            ' below stops the upgrade before its window opens.
            Dim batterylevel = CUInt((pkt.data(0) << 8) Or pkt.data(1))
            If batterylevel <= 50 Then
                MessageBox.Show(My.Resources.str_batteryTooLowToUpgrade, My.Resources.str_Warning)
                Exit Sub
            End If
        End If

        UI.ShowDialog()
        ' The upgrade window is modal, so its closing message is read only after it closes. An
        ' empty message shows nothing.
        If UI.ClosingMessage <> "" Then
            MessageBox.Show(UI.ClosingMessage, "Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub Menu_Help_Help_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Help_Help.Click
        ' The manual is loaded from the manual folder under the application's start-up folder. The
        ' help window's browser is pointed at it both before and after the window is shown.
        Dim url = Application.StartupPath & "\manual\manual.html"
        Dim asUrl As String = System.Uri.EscapeDataString(url)
        HelpWindow.WebBrowser1.Url = New System.Uri(url)
        HelpWindow.Show()
        HelpWindow.WebBrowser1.Navigate(url)
        HelpWindow.WebBrowser1.AllowNavigation = True
    End Sub

    Public Sub Menu_Help_About_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_Help_About.Click
        ' A non-zero BetaVersion adds a "Beta" suffix and its number after the assembly version.
        ' Otherwise the two messages are the same.
        If BetaVersion <> 0 Then
            MessageBox.Show("Version:" & ControlChars.NewLine & My.Application.Info.Version.ToString() & " Beta " & BetaVersion.ToString() & ControlChars.NewLine & ControlChars.NewLine & "Disclaimer:" & ControlChars.NewLine & "THIS SOFTWARE IS PROVIDED ""AS IS"" AND THE AUTHOR DISCLAIMS ALL WARRANTIES WITH REGARD TO THIS SOFTWARE INCLUDING ALL IMPLIED WARRANTIES OF MERCHANTABILITY AND FITNESS. IN NO EVENT SHALL THE AUTHOR BE LIABLE FOR ANY SPECIAL, DIRECT, INDIRECT, OR CONSEQUENTIAL DAMAGES OR ANY DAMAGES WHATSOEVER RESULTING FROM LOSS OF USE, DATA OR PROFITS, WHETHER IN AN ACTION OF CONTRACT, NEGLIGENCE OR OTHER TORTIOUS ACTION, ARISING OUT OF OR IN CONNECTION WITH THE USE OR PERFORMANCE OF THIS SOFTWARE.", "About", MessageBoxButtons.OK)
        Else
            MessageBox.Show("Version:" & ControlChars.NewLine & My.Application.Info.Version.ToString() & ControlChars.NewLine & ControlChars.NewLine & "Disclaimer:" & ControlChars.NewLine & "THIS SOFTWARE IS PROVIDED ""AS IS"" AND THE AUTHOR DISCLAIMS ALL WARRANTIES WITH REGARD TO THIS SOFTWARE INCLUDING ALL IMPLIED WARRANTIES OF MERCHANTABILITY AND FITNESS. IN NO EVENT SHALL THE AUTHOR BE LIABLE FOR ANY SPECIAL, DIRECT, INDIRECT, OR CONSEQUENTIAL DAMAGES OR ANY DAMAGES WHATSOEVER RESULTING FROM LOSS OF USE, DATA OR PROFITS, WHETHER IN AN ACTION OF CONTRACT, NEGLIGENCE OR OTHER TORTIOUS ACTION, ARISING OUT OF OR IN CONNECTION WITH THE USE OR PERFORMANCE OF THIS SOFTWARE.", "About", MessageBoxButtons.OK)
        End If
    End Sub

#End Region

End Class
