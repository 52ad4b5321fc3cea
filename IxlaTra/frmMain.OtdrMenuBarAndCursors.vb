' Assembles the OTDR view's menu bar and toolbar from item objects that already exist on the form,
' and keeps the graph's two measurement cursors, A and B, consistent with the loaded primary trace
' and the visible axis ranges. The menu routine clears every container before refilling it and
' also forces two settings values. ChangeZoom, ScaleCursors, TestIfCursorOverCursor and
' ClearTraces all work on shared state in OTDR.Graph: the Zoom and ZoomY factors, Cursors(0) and
' Cursors(1), the PrimaryTrace points and the GraphPane axis scales. ClearTraces returns that
' state to its starting values: no traces, both cursors at index 0 and zoom 1 on both axes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports ZedGraph
Imports System.Drawing.Printing


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the main menu from the same item objects on every call. Each dropdown is cleared
    ''' before its items are added, so a later call lays the menus out in the order below instead of
    ''' adding to what a previous call left. New separators are created on each pass, and Clear
    ''' drops the old ones.
    ''' </summary>
    Sub OTDR_DrawMenuBar()

        ' Clearing the top level means MainMenu ends up holding only what this routine adds: File,
        ' Edit, Features and Help. Settings is filled further down but is not added to MainMenu
        ' here.
        MainMenu.Items.Clear()


        ' File menu order: Open, the three print commands, CSV export, then Exit, with a separator
        ' between each group.
        Menu_File.DropDownItems.Clear()
        Menu_File.DropDownItems.Add(Menu_File_Open)
        Menu_File.DropDownItems.Add(New ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_Print)
        Menu_File.DropDownItems.Add(Menu_File_PrintPreview)
        Menu_File.DropDownItems.Add(Menu_File_PrintBatch)
        Menu_File.DropDownItems.Add(New ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_ExportCSV)
        Menu_File.DropDownItems.Add(New ToolStripSeparator)
        Menu_File.DropDownItems.Add(Menu_File_Exit)
        MainMenu.Items.Add(Menu_File)

        Menu_Edit.DropDownItems.Clear()

        ' The nested submenus are cleared as well as Menu_Edit, because their children are
        ' re-added below. Clearing only the parent would keep the old children inside each
        ' submenu.
        Menu_Edit_SetLaunch.DropDownItems.Clear()
        Menu_Edit_SetReceive.DropDownItems.Clear()
        Menu_Edit_SetLaunchReceive.DropDownItems.Clear()
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Clear()
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Clear()
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Clear()
        ' Each Set Launch, Set Receive and Launch/Receive submenu gets three entries, aimed at the
        ' primary trace, the selection and the folder. Each is attached to Menu_Edit as soon as it
        ' is filled, and a separator follows the third.
        Menu_Edit_SetLaunch.DropDownItems.Add(Menu_Edit_SetLaunch_Primary)
        Menu_Edit_SetLaunch.DropDownItems.Add(Menu_Edit_SetLaunch_Selected)
        Menu_Edit_SetLaunch.DropDownItems.Add(Menu_Edit_SetLaunch_Folder)

        Menu_Edit.DropDownItems.Add(Menu_Edit_SetLaunch)
        Menu_Edit_SetReceive.DropDownItems.Add(Menu_Edit_SetReceive_Primary)
        Menu_Edit_SetReceive.DropDownItems.Add(Menu_Edit_SetReceive_Selected)
        Menu_Edit_SetReceive.DropDownItems.Add(Menu_Edit_SetReceive_Folder)
        Menu_Edit.DropDownItems.Add(Menu_Edit_SetReceive)

        Menu_Edit_SetLaunchReceive.DropDownItems.Add(Menu_Edit_SetLaunchReceive_Primary)
        Menu_Edit_SetLaunchReceive.DropDownItems.Add(Menu_Edit_SetLaunchReceive_Selection)
        Menu_Edit_SetLaunchReceive.DropDownItems.Add(Menu_Edit_SetLaunchReceive_Folder)
        Menu_Edit.DropDownItems.Add(Menu_Edit_SetLaunchReceive)
        Menu_Edit.DropDownItems.Add(New ToolStripSeparator)

        ' The Primary list comes in three separated groups: four standards, then the OM-grade
        ' entries, then the SM entries. The Selection and Folder lists below repeat exactly this
        ' order with their own item objects, so a new entry must be added in the same position in
        ' all three.
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_ANSI_TIA_568_3_E_2022)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_ISO_IEC_14763_3_2014)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_ISO_IEC_11801_2017)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_EN_50173_2018)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(New ToolStripSeparator)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_1G_SX_OM1)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_1G_SX_OM2)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_1G_LX_OMX)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_10G_S_OM3)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_10G_S_OM4)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_10G_LX4_OMX)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_40G_SR4_OM3)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_40G_SR4_OM4)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_100G_SR4_OM3)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_100G_SR4_OM4)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_100G_SR10_OM3)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_100G_SR10_OM4)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(New ToolStripSeparator)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_1G_LX_SM)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_10G_LX_SM)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_10G_E_SM)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_10G_L_SM)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_40G_LR4_SM)
        Menu_Edit_SetTestStandard_Primary.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary_100G_LR4_SM)

        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_ANSI_TIA_568_3_E_2022)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_ISO_IEC_14763_3_2014)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_ISO_IEC_11801_2017)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_EN_50173_2018)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(New ToolStripSeparator)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_1G_SX_OM1)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_1G_SX_OM2)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_1G_LX_OMX)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_10G_S_OM3)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_10G_S_OM4)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_10G_LX4_OMX)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_40G_SR4_OM3)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_40G_SR4_OM4)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_100G_SR4_OM3)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_100G_SR4_OM4)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_100G_SR10_OM3)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_100G_SR10_OM4)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(New ToolStripSeparator)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_1G_LX_SM)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_10G_LX_SM)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_10G_E_SM)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_10G_L_SM)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_40G_LR4_SM)
        Menu_Edit_SetTestStandard_Selection.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection_100G_LR4_SM)

        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_ANSI_TIA_568_3_E_2022)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_ISO_IEC_14763_3_2014)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_ISO_IEC_11801_2017)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_EN_50173_2018)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(New ToolStripSeparator)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_1G_SX_OM1)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_1G_SX_OM2)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_1G_LX_OMX)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_10G_S_OM3)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_10G_S_OM4)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_10G_LX4_OMX)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_40G_SR4_OM3)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_40G_SR4_OM4)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_100G_SR4_OM3)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_100G_SR4_OM4)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_100G_SR10_OM3)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_100G_SR10_OM4)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(New ToolStripSeparator)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_1G_LX_SM)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_10G_LX_SM)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_10G_E_SM)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_10G_L_SM)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_40G_LR4_SM)
        Menu_Edit_SetTestStandard_Folder.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder_100G_LR4_SM)

        ' The three test-standard submenus go in after the separator that closes the
        ' launch/receive group.
        Menu_Edit.DropDownItems.Add(Menu_Edit_SetTestStandard_Primary)
        Menu_Edit.DropDownItems.Add(Menu_Edit_SetTestStandard_Selection)
        Menu_Edit.DropDownItems.Add(Menu_Edit_SetTestStandard_Folder)


        MainMenu.Items.Add(Menu_Edit)


        Menu_Settings.DropDownItems.Clear()

        ' The flag is set to True just before it is tested, so the If always takes its first
        ' branch: ClickOnce is checked and ClickHold is unchecked. Only ClickOnce is placed in the
        ' snap submenu.
        My.Settings.GraphLeftClickSnap = True
        Menu_Settings_GraphCursorSnap.DropDownItems.Clear()
        If My.Settings.GraphLeftClickSnap = True Then
            Menu_Settings_GraphCursorSnap_ClickOnce.CheckState = CheckState.Checked
            Menu_Settings_GraphCursorSnap_ClickHold.CheckState = CheckState.Unchecked
        Else
            Menu_Settings_GraphCursorSnap_ClickOnce.CheckState = CheckState.Unchecked
            Menu_Settings_GraphCursorSnap_ClickHold.CheckState = CheckState.Checked
        End If
        Menu_Settings_GraphCursorSnap.DropDownItems.Add(Menu_Settings_GraphCursorSnap_ClickOnce)
        Menu_Settings.DropDownItems.Add(Menu_Settings_GraphCursorSnap)

        ' Each redraw of the menu sets certification mode to False and makes the macro-bend and
        ' bidirectional items enabled and visible.
        My.Settings.AnalysisMode_Certification = False
        Menu_Features.DropDownItems.Clear()
        Menu_Features_MacroBend.Enabled = True
        Menu_Features_MacroBend.Visible = True
        Menu_Features_Bidirectional.Enabled = True
        Menu_Features_Bidirectional.Visible = True
        ' FileTransfer and Simulator follow the connection state at the moment the menu is drawn.
        ' Their state is set here, but this routine adds neither of them to the Features dropdown.
        If Connection.Connected Then
            Menu_Features_FileTransfer.Enabled = True
            Menu_Features_Simulator.Enabled = True
        Else
            Menu_Features_FileTransfer.Enabled = False
            Menu_Features_Simulator.Enabled = False
        End If
        ' Features order: the two analysis items, a separator, then the report-logo pair.
        Menu_Features.DropDownItems.Add(Menu_Features_MacroBend)
        Menu_Features.DropDownItems.Add(Menu_Features_Bidirectional)
        Menu_Features.DropDownItems.Add(New ToolStripSeparator)
        Menu_Features.DropDownItems.Add(Menu_Features_ReportLogo)
        Menu_Features.DropDownItems.Add(Menu_Features_ClearReportLogo)
        MainMenu.Items.Add(Menu_Features)

        Menu_Help.DropDownItems.Clear()
        Menu_Help.DropDownItems.Add(Menu_Help_Help)
        Menu_Help.DropDownItems.Add(Menu_Help_About)
        MainMenu.Items.Add(Menu_Help)

        ' The form and the OTDR tab page get the same background color, so the tab blends with the
        ' form around it.
        Me.BackColor = Color.FromArgb(220, 220, 255)
        OTDR_Tab_Page.BackColor = System.Drawing.Color.FromArgb(220, 220, 255)

    End Sub

    ''' <summary>
    ''' Appends the toolbar buttons in order: file and print buttons, a separator, then the trace
    ''' display controls. MainToolStrip is not cleared first, so the items go after whatever the
    ''' strip already holds.
    ''' </summary>
    Sub OTDR_DrawToolBar()
        MainToolStrip.Items.Add(TSB_Open)
        MainToolStrip.Items.Add(TSB_Print)
        MainToolStrip.Items.Add(TSB_PrintPreview)
        MainToolStrip.Items.Add(TSB_Header)
        MainToolStrip.Items.Add(New ToolStripSeparator)
        MainToolStrip.Items.Add(TSB_IOR)
        MainToolStrip.Items.Add(TSB_LossMode)
        MainToolStrip.Items.Add(TSB_DBOffset)
        MainToolStrip.Items.Add(TSB_Unit)
        MainToolStrip.Items.Add(TSB_Zoom)
    End Sub
    ''' <summary>
    ''' Applies new X and Y zoom factors. It returns without doing anything when no trace is loaded
    ''' or when both factors already match, which avoids redrawing for nothing. Otherwise it stores
    ''' both factors, relabels the zoom button, resyncs the scrollbar, and then refreshes the graph,
    ''' the map and the vertical scrollbar.
    ''' </summary>
    Public Sub ChangeZoom(ByVal NewZoom As Short, ByVal NewZoomY As Short)
        ' Or rather than OrElse, so both conditions are evaluated; neither one has side effects.
        If OTDR.Graph.LoadedTraces.Count = 0 Or (OTDR.Graph.Zoom = NewZoom And OTDR.Graph.ZoomY = NewZoomY) Then Exit Sub
        OTDR.Graph.Zoom = NewZoom
        OTDR.Graph.ZoomY = NewZoomY
        ' The label names both axes because this path always changes zoom on X and Y together.
        Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom & ": X/Y"
        UpdateZoomScrollbar()
        OTDR.Graph.Refresh()
        OTDR.Map.Refresh()
        VScrollBar1.Refresh()
    End Sub

    ''' <summary>
    ''' Clamps both cursor indices to the primary trace's point count, keeps A at or below B, and
    ''' then places the cursor lines and labels in graph coordinates. It must run after any change
    ''' to the axis scales or the primary trace, because the positions are read from the current
    ''' scale values.
    ''' </summary>
    Public Sub ScaleCursors()
        If OTDR Is Nothing OrElse OTDR.Graph Is Nothing Then Exit Sub
        ' When no trace is loaded, the cursors are hidden and the routine exits before
        ' PrimaryTrace is read.
        If OTDR.Graph.LoadedTraces.Count = 0 Then
            OTDR.Graph.Cursors(0).Line.IsVisible = False
            OTDR.Graph.Cursors(1).Line.IsVisible = False
            OTDR.Graph.Cursors(0).Label.IsVisible = False
            OTDR.Graph.Cursors(1).Label.IsVisible = False

            Exit Sub
        End If
        ' The Active flag decides which cursor gives way when the two cross. Example with NPts =
        ' 1000: if A is active with A = 1200 and B = 500, A is clamped to 999 and B is pushed up
        ' to 999. If B is active with A = 700 and B = 400, B stays and A is pulled down to 400.
        If OTDR.Graph.Cursors(0).Active Then
            If OTDR.Graph.Cursors(0).Index >= OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts Then OTDR.Graph.Cursors(0).Index = OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts - 1
            If OTDR.Graph.Cursors(1).Index >= OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts Then OTDR.Graph.Cursors(1).Index = OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts - 1
            If OTDR.Graph.Cursors(0).Index > OTDR.Graph.Cursors(1).Index Then OTDR.Graph.Cursors(1).Index = OTDR.Graph.Cursors(0).Index
        Else
            If OTDR.Graph.Cursors(1).Index >= OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts Then OTDR.Graph.Cursors(1).Index = OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts - 1
            ' In this branch A is never clamped directly. It still ends up in range, because it
            ' ends at or below B and B is at most NPts - 1.
            If OTDR.Graph.Cursors(1).Index < OTDR.Graph.Cursors(0).Index Then OTDR.Graph.Cursors(0).Index = OTDR.Graph.Cursors(1).Index
        End If

        ' Both values are X positions in graph units taken from the trace samples at the cursor
        ' indices, not the indices themselves.
        Dim PointAX As Double
        Dim PointBX As Double
        PointAX = OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points(CInt(OTDR.Graph.Cursors(0).Index)).X
        PointBX = OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.Points(CInt(OTDR.Graph.Cursors(1).Index)).X
        ' Each line starts at the Y minimum and its height is the full Y span, so it draws as a
        ' vertical bar across the visible pane at the current Y zoom.
        OTDR.Graph.Cursors(0).Line.Location.TopLeft = New PointF(PointAX, OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Min)
        OTDR.Graph.Cursors(1).Line.Location.TopLeft = New PointF(PointBX, OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Min)
        OTDR.Graph.Cursors(0).Line.Location.Height = OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max - OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Min
        OTDR.Graph.Cursors(1).Line.Location.Height = OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max - OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Min

        ' If A lies left of the visible X range, its line is hidden and the label reads "< A",
        ' pinned to the top-left corner so the user can see the cursor is off screen. A is tested
        ' only against the left edge.
        If PointAX < OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min Then
            OTDR.Graph.Cursors(0).Line.IsVisible = False
            OTDR.Graph.Cursors(0).Label.Text = "< A"
            OTDR.Graph.Cursors(0).Label.Location.TopLeft = New PointF(OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min, OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max)
        Else
            OTDR.Graph.Cursors(0).Line.IsVisible = True
            OTDR.Graph.Cursors(0).Label.Text = "A"
            ' The label is shifted left by 0.01 * ZoomFactor / Zoom so it sits beside the line.
            ' With ZoomFactor 10 and Zoom 2 the shift is 0.05 X units, and it gets smaller as zoom
            ' increases.
            OTDR.Graph.Cursors(0).Label.Location.TopLeft = New PointF(PointAX - 0.01 * OTDR.Graph.ZoomFactor / OTDR.Graph.Zoom, OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max)
        End If

        ' B is tested only against the right edge. When it is past that edge, the label "B >" sits
        ' at the right edge, shifted left by the same amount as the in-range labels.
        If PointBX > OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max Then
            OTDR.Graph.Cursors(1).Line.IsVisible = False
            OTDR.Graph.Cursors(1).Label.Text = "B >"
            OTDR.Graph.Cursors(1).Label.Location.TopLeft = New PointF(OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max - 0.01 * OTDR.Graph.ZoomFactor / OTDR.Graph.Zoom, OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max)
        Else
            OTDR.Graph.Cursors(1).Line.IsVisible = True
            OTDR.Graph.Cursors(1).Label.Text = "B"
            OTDR.Graph.Cursors(1).Label.Location.TopLeft = New PointF(PointBX - 0.01 * OTDR.Graph.ZoomFactor / OTDR.Graph.Zoom, OTDR.Graph.GraphControl.GraphPane.YAxis.Scale.Max)
        End If
        ' Only the map is refreshed here; the graph itself is left for the caller to redraw.
        OTDR.Map.Refresh()
    End Sub
    ''' <summary>
    ''' Hit-tests the mouse X position, in graph units, against the two cursor lines. The tolerance
    ''' is 2% of the visible X span. It updates the MouseCursorHover flags and redraws only when the
    ''' hovered cursor changes.
    ''' </summary>
    Public Sub TestIfCursorOverCursor(ByVal x As Double, ByVal y As Double)
        Dim cA As Integer
        Dim cB As Integer
        Dim A As Double
        Dim B As Double
        Dim ab As Double

        ' cA is the current hover state, where -1 means neither cursor. If both flags are set,
        ' cursor 0 is reported.
        If OTDR.Graph.Cursors(0).MouseCursorHover Then
            cA = 0
        ElseIf OTDR.Graph.Cursors(1).MouseCursorHover Then
            cA = 1
        Else
            cA = -1
        End If

        A = OTDR.Graph.Cursors(0).Line.Location.X
        B = OTDR.Graph.Cursors(1).Line.Location.X

        ' Example: with a visible X range of 0 to 5, ab = 0.1, so a cursor at 2.0 counts as hit
        ' for 1.9 < x < 2.1. Because the tolerance is a share of the visible span, it shrinks as
        ' the user zooms in.
        ab = (OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Max - OTDR.Graph.GraphControl.GraphPane.XAxis.Scale.Min) * 0.02

        cB = -1
        If x > A - ab And x < A + ab Then
            cB = 0
        End If
        ' B is tested after A, so when the two cursors lie within the tolerance of each other, B
        ' wins the hover.
        If x > B - ab And x < B + ab Then
            cB = 1
        End If

        ' Comparing the old and new hover targets means mouse movement that keeps the same target
        ' triggers no graph refresh.
        If cA <> cB Then
            If cB = -1 Then
                OTDR.Graph.Cursors(0).MouseCursorHover = False
                OTDR.Graph.Cursors(1).MouseCursorHover = False

            ElseIf cB = 0 Then
                OTDR.Graph.Cursors(0).MouseCursorHover = True
                OTDR.Graph.Cursors(1).MouseCursorHover = False

            ElseIf cB = 1 Then
                OTDR.Graph.Cursors(0).MouseCursorHover = False
                OTDR.Graph.Cursors(1).MouseCursorHover = True
            End If
            OTDR.Graph.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Unloads every trace from the graph and clears its data, then resets the event list, the
    ''' cursors, the zoom and the scrollbars, and redraws the views. Cursor indices go back to 0, so
    ''' no stale index points past the end of a trace loaded later.
    ''' </summary>
    Public Sub ClearTraces()
        Dim dTrace As OTDR_Trace_Class
        For Each dTrace In OTDR.Graph.LoadedTraces
            UnloadTraceFromGraph(dTrace)
            dTrace.Clear()
        Next
        ' The list is emptied after the For Each loop rather than inside it, so the collection is
        ' not changed while it is being walked.
        OTDR.Graph.LoadedTraces.Clear()
        ClearEventList()
        OTDR.Graph.Cursors(0).Index = 0
        OTDR.Graph.Cursors(1).Index = 0
        OTDR.Graph.Zoom = 1
        OTDR.Graph.ZoomY = 1
        VScrollBar1.Value = VScrollBar1.Minimum
        HScrollBar1.Value = HScrollBar1.Minimum
        OTDR.Graph.Refresh()
        OTDR.Map.Refresh()
        Tab_Identification.Refresh()
        ' Every file list entry's text is set back to black, whatever color it had before.
        For Each i As ListViewItem In ListView_FileList.Items
            i.ForeColor = Color.Black
        Next
    End Sub

End Class
