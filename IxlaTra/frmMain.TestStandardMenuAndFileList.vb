' Forwards the form's menu, button, list and scrollbar events to the code that acts on them, and
' routes each file the user double-clicks by its extension. The test-standard menu items each pass
' one standard constant to one of three setters: primary trace, file selection or folder. The
' event-table buttons and the context-menu items call the same helpers, so both paths behave the
' same. A selected table row is turned into an event, and the two graph cursors are placed around
' it. Up to two .sor traces, a single LTS file or an OSA file can be loaded or unloaded, and the
' zoom scrollbar converts between its integer value and the graph's zoom factors.
Option Explicit On

Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Threading.Timer
Imports System.Object
Imports System.Windows.Forms
Imports System.Windows.Forms.Application
Imports System.Windows.Forms.SystemInformation
Imports System.Drawing
Imports System.Security.Cryptography
Imports Microsoft.Win32

Imports ZedGraph
Imports ZedGraph.PointPairList
Imports Ionic.Zip
Imports System.Threading.Thread

Imports MyToolbox

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Event Tables"

#End Region

#Region "LTS Reports"

#End Region

#Region "Singlemode Single Fibre Bidi Test Standard Sets"
#End Region

#Region "Singlemode Four Fibre Test Standard Sets"
#End Region


#Region "Test Standards Parameters: Primary Traces"
    ''' <summary>
    ''' Each handler in this region passes one fixed standard constant to
    ''' SetTestStandard_PrimaryTrace and does nothing else, so adding a standard means adding a menu
    ''' item, its constant and one handler like this.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Primary_40G_SR4_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_40G_SR4_OM3.Click
        SetTestStandard_PrimaryTrace(STANDARD_40G_SR4_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_40G_SR4_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_40G_SR4_OM4.Click
        SetTestStandard_PrimaryTrace(STANDARD_40G_SR4_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_100G_SR4_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_100G_SR4_OM3.Click
        SetTestStandard_PrimaryTrace(STANDARD_100G_SR4_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_100G_SR4_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_100G_SR4_OM4.Click
        SetTestStandard_PrimaryTrace(STANDARD_100G_SR4_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_100G_SR10_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_100G_SR10_OM3.Click
        SetTestStandard_PrimaryTrace(STANDARD_100G_SR10_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_100G_SR10_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_100G_SR10_OM4.Click
        SetTestStandard_PrimaryTrace(STANDARD_100G_SR10_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_1G_LX_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_1G_LX_SM.Click
        SetTestStandard_PrimaryTrace(STANDARD_1G_LX_SM)
    End Sub

    ''' <summary>
    ''' The menu item named 10G_LX_SM is wired to the STANDARD_10G_LX4_SM constant, so both names
    ''' refer to the same standard here.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Primary_10G_LX4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_10G_LX_SM.Click
        SetTestStandard_PrimaryTrace(STANDARD_10G_LX4_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_10G_E_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_10G_E_SM.Click
        SetTestStandard_PrimaryTrace(STANDARD_10G_E_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_10G_L_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_10G_L_SM.Click
        SetTestStandard_PrimaryTrace(STANDARD_10G_L_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_40G_LR4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_40G_LR4_SM.Click
        SetTestStandard_PrimaryTrace(STANDARD_40G_LR4_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Primary_100G_LR4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Primary_100G_LR4_SM.Click
        SetTestStandard_PrimaryTrace(STANDARD_100G_LR4_SM)
    End Sub
#End Region

#Region "Test Standards Parameters: File Selections"
    ''' <summary>
    ''' These handlers follow the same pattern as the primary-trace ones, but they pass their
    ''' constant to SetTestStandard_Selection. Some standards, such as the ANSI/TIA and ISO/IEC
    ''' sets, exist only in this list and the folder list, not in the primary-trace menu.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Selection_ANSI_TIA_568_3_E_2022_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_ANSI_TIA_568_3_E_2022.Click
        SetTestStandard_Selection(STANDARD_ANSI_TIA_568_3_E_2022)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_ISO_IEC_14763_3_2014_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_ISO_IEC_14763_3_2014.Click
        SetTestStandard_Selection(STANDARD_ISO_IEC_14763_3_2014)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_ISO_IEC_11801_2017_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_ISO_IEC_11801_2017.Click
        SetTestStandard_Selection(STANDARD_ISO_IEC_11801_2017)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_EN_50173_2018_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_EN_50173_2018.Click
        SetTestStandard_Selection(STANDARD_EN_50173_2018)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_1G_SX_OM1_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_1G_SX_OM1.Click
        SetTestStandard_Selection(STANDARD_1G_SX_OM1)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_1G_SX_OM2_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_1G_SX_OM2.Click
        SetTestStandard_Selection(STANDARD_1G_SX_OM2)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_1G_LX_OMX_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_1G_LX_OMX.Click
        SetTestStandard_Selection(STANDARD_1G_LX_OMX)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_10G_S_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_10G_S_OM3.Click
        SetTestStandard_Selection(STANDARD_10G_S_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_10G_S_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_10G_S_OM4.Click
        SetTestStandard_Selection(STANDARD_10G_S_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_10G_LX4_OMX_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_10G_LX4_OMX.Click
        SetTestStandard_Selection(STANDARD_10G_LX4_OMX)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_40G_SR4_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_40G_SR4_OM3.Click
        SetTestStandard_Selection(STANDARD_40G_SR4_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_40G_SR4_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_40G_SR4_OM4.Click
        SetTestStandard_Selection(STANDARD_40G_SR4_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_100G_SR4_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_100G_SR4_OM3.Click
        SetTestStandard_Selection(STANDARD_100G_SR4_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_100G_SR4_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_100G_SR4_OM4.Click
        SetTestStandard_Selection(STANDARD_100G_SR4_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_100G_SR10_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_100G_SR10_OM3.Click
        SetTestStandard_Selection(STANDARD_100G_SR10_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_100G_SR10_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_100G_SR10_OM4.Click
        SetTestStandard_Selection(STANDARD_100G_SR10_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_1G_LX_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_1G_LX_SM.Click
        SetTestStandard_Selection(STANDARD_1G_LX_SM)
    End Sub

    ''' <summary>
    ''' As in the primary-trace menu, the LX_SM item passes the LX4_SM constant.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Selection_10G_LX_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_10G_LX_SM.Click
        SetTestStandard_Selection(STANDARD_10G_LX4_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_10G_E_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_10G_E_SM.Click
        SetTestStandard_Selection(STANDARD_10G_E_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_10G_L_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_10G_L_SM.Click
        SetTestStandard_Selection(STANDARD_10G_L_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_40G_LR4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_40G_LR4_SM.Click
        SetTestStandard_Selection(STANDARD_40G_LR4_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Selection_100G_LR4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Selection_100G_LR4_SM.Click
        SetTestStandard_Selection(STANDARD_100G_LR4_SM)
    End Sub
#End Region

#Region "Test Standards Parameters: Folder Selections"


    ''' <summary>
    ''' Folder handlers mirror the file-selection list one for one and pass the same constants to
    ''' SetTestStandard_Folder.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Folder_ANSI_TIA_568_3_E_2022_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_ANSI_TIA_568_3_E_2022.Click
        SetTestStandard_Folder(STANDARD_ANSI_TIA_568_3_E_2022)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_ISO_IEC_14763_3_2014_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_ISO_IEC_14763_3_2014.Click
        SetTestStandard_Folder(STANDARD_ISO_IEC_14763_3_2014)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_ISO_IEC_11801_2017_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_ISO_IEC_11801_2017.Click
        SetTestStandard_Folder(STANDARD_ISO_IEC_11801_2017)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_EN_50173_2018_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_EN_50173_2018.Click
        SetTestStandard_Folder(STANDARD_EN_50173_2018)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_1G_SX_OM1_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_1G_SX_OM1.Click
        SetTestStandard_Folder(STANDARD_1G_SX_OM1)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_1G_SX_OM2_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_1G_SX_OM2.Click
        SetTestStandard_Folder(STANDARD_1G_SX_OM2)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_1G_LX_OMX_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_1G_LX_OMX.Click
        SetTestStandard_Folder(STANDARD_1G_LX_OMX)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_10G_S_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_10G_S_OM3.Click
        SetTestStandard_Folder(STANDARD_10G_S_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_10G_S_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_10G_S_OM4.Click
        SetTestStandard_Folder(STANDARD_10G_S_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_10G_LX4_OMX_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_10G_LX4_OMX.Click
        SetTestStandard_Folder(STANDARD_10G_LX4_OMX)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_40G_SR4_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_40G_SR4_OM3.Click
        SetTestStandard_Folder(STANDARD_40G_SR4_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_40G_SR4_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_40G_SR4_OM4.Click
        SetTestStandard_Folder(STANDARD_40G_SR4_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_100G_SR4_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_100G_SR4_OM3.Click
        SetTestStandard_Folder(STANDARD_100G_SR4_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_100G_SR4_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_100G_SR4_OM4.Click
        SetTestStandard_Folder(STANDARD_100G_SR4_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_100G_SR10_OM3_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_100G_SR10_OM3.Click
        SetTestStandard_Folder(STANDARD_100G_SR10_OM3)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_100G_SR10_OM4_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_100G_SR10_OM4.Click
        SetTestStandard_Folder(STANDARD_100G_SR10_OM4)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_1G_LX_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_1G_LX_SM.Click
        SetTestStandard_Folder(STANDARD_1G_LX_SM)
    End Sub

    ''' <summary>
    ''' The LX_SM folder item also passes the LX4_SM constant.
    ''' </summary>
    Public Sub Menu_Edit_SetTestStandard_Folder_10G_LX_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_10G_LX_SM.Click
        SetTestStandard_Folder(STANDARD_10G_LX4_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_10G_E_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_10G_E_SM.Click
        SetTestStandard_Folder(STANDARD_10G_E_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_10G_L_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_10G_L_SM.Click
        SetTestStandard_Folder(STANDARD_10G_L_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_40G_LR4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_40G_LR4_SM.Click
        SetTestStandard_Folder(STANDARD_40G_LR4_SM)
    End Sub

    Public Sub Menu_Edit_SetTestStandard_Folder_100G_LR4_SM_Click(sender As Object, e As EventArgs) Handles Menu_Edit_SetTestStandard_Folder_100G_LR4_SM.Click
        SetTestStandard_Folder(STANDARD_100G_LR4_SM)
    End Sub

#End Region

#Region "Event Table Buttons"

    ''' <summary>
    ''' The buttons in this region and the matching context-menu items further down call the same
    ''' helper methods, so any change to event editing behaves the same from either control.
    ''' </summary>
    Private Sub Button_AddEvent_Click(sender As Object, e As EventArgs) Handles Button_AddEvent.Click
        AddNewEvent()
    End Sub

    Private Sub Button_RemoveEvent_Click(sender As Object, e As EventArgs) Handles Button_RemoveEvent.Click
        RemoveEvent()
    End Sub

    Private Sub Button_SetEventAsEOF_Click(sender As Object, e As EventArgs) Handles Button_SetEventAsEOF.Click
        SetEventAsEOF()
    End Sub

    Private Sub Button_EventSetLaunch_Click(sender As Object, e As EventArgs) Handles Button_EventSetLaunch.Click
        SetEventAsLaunch()
    End Sub

    Private Sub Button_EventSetReceive_Click(sender As Object, e As EventArgs) Handles Button_EventSetReceive.Click
        SetEventAsReceive()
    End Sub

    Private Sub RefreshAnalysisToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshAnalysis_ToolStripMenuItem.Click
        RefreshEventAnalysis()
    End Sub

    Private Sub RemoveEvent_Click(sender As Object, e As EventArgs) Handles RemoveEvent_ToolStripMenuItem.Click
        RemoveEvent()
    End Sub

    Private Sub SetLaunch_ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetLaunch_ToolStripMenuItem.Click
        SetEventAsLaunch()
    End Sub

    Private Sub SetReceive_ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetReceive_ToolStripMenuItem.Click
        SetEventAsReceive()
    End Sub

    Private Sub SetEndToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetEndEvent_ToolStripMenuItem.Click
        SetEventAsEOF()
    End Sub

    ''' <summary>
    ''' Does nothing when no table row is selected. Otherwise it recalculates the chosen event's
    ''' loss and then re-evaluates the primary trace.
    ''' </summary>
    Private Sub RecalculateEventLoss_ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RecalculateEventLoss_ToolStripMenuItem.Click
        If ListView_EventList.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim ev As OTDR_Event_Class = GetEventFromSelectedTableItem()
        ev.RecalculateLoss()

        ' Pass/fail is evaluated after the loss is recalculated, so the verdict and the rebuilt
        ' schematic both use the new loss value.
        OTDR.Graph.PrimaryTrace.DeterminePassFail()
        OTDR.SchematicTab.CreateFromTrace(OTDR.Graph.PrimaryTrace, 20, 20)
    End Sub

    Private Sub AddEvent_Click(sender As Object, e As EventArgs) Handles AddEvent_ToolStripMenuItem.Click
        AddNewEvent()
    End Sub

    ''' <summary>
    ''' Places the two graph cursors for the given event. With Nothing, they go to the primary
    ''' link's span start and end. With a non-span event, only the active cursor moves, to the
    ''' event's index. With a span event, they go to the span's begin and end indices. The argument
    ''' is passed ByRef but is never reassigned.
    ''' </summary>
    Public Sub EventList_SelectEvent(ByRef ev As OTDR_Event_Class)
        ' The buttons and context menu are updated before the Nothing branch, so clearing the
        ' selection also updates their state.
        UpdateEventTableButtonsAndContextMenu(ev)

        If ev Is Nothing Then

            'Move the cursor to the start of the link
            Dim WasActive As Boolean = OTDR.Graph.Cursors(0).Active
            OTDR.Graph.Cursors(0).Active = True
            MoveToIndex(OTDR.Graph.PrimaryTrace.Link.SpanStart)

            'Move the second cursor to the end of the link
            OTDR.Graph.Cursors(0).Active = False
            MoveToIndex(OTDR.Graph.PrimaryTrace.Link.SpanEnd)

            OTDR.Graph.Cursors(0).Active = WasActive

            OTDR.Graph.Refresh()

        ElseIf ev.Flags.Span = False Then
            MoveToIndex(ev.Index)
            OTDR.Graph.Refresh()
        Else
            'Move the coarse cursor to the beginning of the active span
            Dim WasActive As Boolean = OTDR.Graph.Cursors(0).Active
            OTDR.Graph.Cursors(0).Active = True
            MoveToIndex(ev.SpanBeginIndex)

            'Move the second cursor to the end of the active span
            OTDR.Graph.Cursors(0).Active = False
            MoveToIndex(ev.SpanEndIndex)

            OTDR.Graph.Cursors(0).Active = WasActive

            OTDR.Graph.Refresh()

        End If

        ' Marks the active cursor with a solid line and the other with a dashed line. The fit
        ' curves are coloured dark blue when cursor 0 is active and dark red when cursor 1 is
        ' active.
        If OTDR.Graph.Cursors(0).Active Then
            OTDR.Graph.Cursors(0).Line.Line.Style = Drawing2D.DashStyle.Solid
            OTDR.Graph.Cursors(1).Line.Line.Style = Drawing2D.DashStyle.Dash

            ' Any of these curves may be absent from the pane. An absent curve is skipped and the
            ' others are still recoloured.
            Try
                For Each CurveName As String In {"SpliceCurve1", "SpliceCurve2", "LSACurve1", "LSACurve2"}
                    Dim FitCurve As CurveItem = OTDR.Graph.GraphControl.GraphPane.CurveList(CurveName)
                    If FitCurve IsNot Nothing Then
                        FitCurve.Color = Color.DarkBlue
                    End If
                Next
            Catch ex As Exception
            End Try


            ' The scrollbar follows the active cursor's index. A value outside the scrollbar's
            ' Minimum to Maximum range makes the Value assignment throw, and this assignment sits
            ' outside the Try.
            HScrollBar1.Value = CInt(OTDR.Graph.Cursors(0).Index)
        Else
            OTDR.Graph.Cursors(1).Line.Line.Style = Drawing2D.DashStyle.Solid
            OTDR.Graph.Cursors(0).Line.Line.Style = Drawing2D.DashStyle.Dash
            HScrollBar1.Value = CInt(OTDR.Graph.Cursors(1).Index)
            ' This branch checks each named curve on its own instead of looping, so a missing
            ' curve is skipped without the Try used above.
            Dim Curve As CurveItem = OTDR.Graph.GraphControl.GraphPane.CurveList("SpliceCurve1")
            If Curve IsNot Nothing Then
                Curve.Color = Color.DarkRed
            End If

            Curve = OTDR.Graph.GraphControl.GraphPane.CurveList("SpliceCurve2")
            If Curve IsNot Nothing Then
                Curve.Color = Color.DarkRed
            End If

            Curve = OTDR.Graph.GraphControl.GraphPane.CurveList("LSACurve1")
            If Curve IsNot Nothing Then
                Curve.Color = Color.DarkRed
            End If

            Curve = OTDR.Graph.GraphControl.GraphPane.CurveList("LSACurve2")
            If Curve IsNot Nothing Then
                Curve.Color = Color.DarkRed
            End If

        End If
        ' The cursor-moved handling runs before the map and graph are redrawn, so the redraw shows
        ' the new cursor state.
        OTDR.Graph.Handles_Cursor_Moved()

        OTDR.Map.Refresh()

        OTDR.Graph.Refresh()


    End Sub

    ''' <summary>
    ''' ListView row indices start at 0, while the event collection is read from index 1. The first
    ''' row (index 0) therefore reads Collection(1), which assumes the table rows are in the same
    ''' order as the primary trace's events.
    ''' </summary>
    Public Sub EventList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView_EventList.SelectedIndexChanged
        If ListView_EventList.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim ev As OTDR_Event_Class = OTDR.Graph.PrimaryTrace.Events.Collection(ListView_EventList.SelectedItems(0).Index + 1)
        EventList_SelectEvent(ev)

    End Sub

    ''' <summary>
    ''' The null check covers splitter moves before OTDR is assigned, and the Try discards any map
    ''' refresh error so the splitter itself still repaints.
    ''' </summary>
    Private Sub SplitContainer2_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer2.SplitterMoved
        Try
            If OTDR IsNot Nothing Then
                OTDR.Map.Refresh()
            End If
        Catch ex As Exception

        End Try
        SplitContainer2.Refresh()
    End Sub

#End Region

#Region "File List"
    Private Sub TextBox_FileListDirectory_Click(sender As Object, e As EventArgs) Handles TextBox_FileListDirectory.Click
        ' Mono raises Click for the right button too; that one opens the context menu.
        If TypeOf e Is MouseEventArgs AndAlso CType(e, MouseEventArgs).Button = MouseButtons.Right Then Return
        ' Opens the directory chooser on a left click or a non-mouse click.
        FileList_SelectDirectory()

    End Sub

    Private Sub ListView_ProjectList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListView_ProjectList.MouseDoubleClick

        ' Traces are cleared before the target folder is known, so even a [BACK] that fails below
        ' leaves the graph empty.
        ClearTraces()

        ' "[BACK]" is a pseudo-entry that moves one level up from the stored directory. Every
        ' other item carries a full directory path in its Name.
        If ListView_ProjectList.SelectedItems(0).Text = "[BACK]" Then
            Try
                ' At a root, GetParent returns Nothing and FullName throws. The GetFiles call is a
                ' probe that throws if the parent cannot be listed. Either failure exits before
                ' Save and the list refresh.
                My.Settings.FileDirectory = Directory.GetParent(My.Settings.FileDirectory).FullName
                Dim tmp As Object = Directory.GetFiles(My.Settings.FileDirectory)
            Catch ex As Exception
                Exit Sub
            End Try

        Else
            My.Settings.FileDirectory = ListView_ProjectList.SelectedItems(0).Name
        End If

        ' The new directory is persisted first, and the list is then rebuilt from it.
        My.Settings.Save()
        FileList_Refresh()

    End Sub

    Private Sub ListView_FileList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListView_FileList.MouseDoubleClick

        ' Item Name holds the file's full path, as it does in the project list.
        Dim tmp As ListViewItem = ListView_FileList.SelectedItems(0)
        If tmp Is Nothing Then
            Exit Sub
        End If

        Dim FilePath As String = tmp.Name

        ' File.Exists returns a Boolean, and False compares equal to 0, so this exits when the
        ' file is missing.
        If File.Exists(FilePath) = 0 Then
            Exit Sub
        End If

        ' Lower-casing the extension lets ".SOR" and ".sor" take the same branch.
        Dim ext As String = Path.GetExtension(FilePath).ToLower

        If ext = ".sor" Then

            ' Loaded traces are keyed by file path, so a second double-click on a loaded .sor file
            ' unloads it and resets its colour to black.
            If OTDR.Graph.LoadedTraces.Contains(FilePath) Then
                ListView_FileList_MouseDoubleClick_UnloadTelcordiaTrace(FilePath)
                tmp.ForeColor = Color.Black
                ListView_FileList.SelectedItems.Clear()

                OTDR.Refresh()
                Exit Sub
            End If

            ' At most two traces can be loaded. A third double-click on an unloaded .sor file is
            ' ignored without a message.
            If OTDR.Graph.LoadedTraces.Count = 2 Then
                Exit Sub
            End If


            If Not ListView_FileList_MouseDoubleClick_LoadTelcordiaTrace() Then
                Exit Sub
            End If
            ' The item takes the colour of the curve named after its path: red for the first trace
            ' and blue for the second.
            tmp.ForeColor = OTDR.Graph.GraphControl.GraphPane.CurveList(FilePath).Color
            ListView_FileList.SelectedItems.Clear()

            Exit Sub
        ElseIf ext = ".lts" Then

            ' Every item is reset to black, including .sor items coloured for loaded traces,
            ' because red here marks the one loaded LTS file.
            For Each m As ListViewItem In ListView_FileList.Items
                m.ForeColor = Color.Black
            Next

            ' There are three cases. With nothing loaded, the file is loaded. When the same path
            ' is already loaded, it is unloaded and the field is cleared. When a different file is
            ' loaded, it is unloaded first and the new one is loaded, so only one LTS file is
            ' active at a time.
            If LTS_LoadedFile Is Nothing Then
                LTS_LoadedFile = New LTS(True)
                LTS_LoadedFile.loadFile(FilePath)
                LTS_LoadedFile.enableControls()
                tmp.ForeColor = Color.Red

            ElseIf FilePath = LTS_LoadedFile.LoadedFilePath Then
                LTS_LoadedFile.unloadFile()
                LTS_LoadedFile.disableControls()
                LTS_LoadedFile = Nothing
            Else
                LTS_LoadedFile.unloadFile()
                LTS_LoadedFile.disableControls()

                LTS_LoadedFile = Nothing


                LTS_LoadedFile = New LTS(True)
                LTS_LoadedFile.loadFile(FilePath)
                LTS_LoadedFile.enableControls()
                tmp.ForeColor = Color.Red
            End If

        ElseIf ext = ".osa" Then

            For Each m As ListViewItem In ListView_FileList.Items
                m.ForeColor = Color.Black
            Next


            ' A new OSA object replaces the previous one on every double-click. The stats table is
            ' only rebuilt when Load succeeds.
            OSAFileData = New OSA_File_Class

            If OSAFileData.Load(FilePath) Then
                PopulateExtendedStatsTable()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False, without touching the graph, when the file is missing or the trace fails to
    ''' load. Otherwise it adds the trace to the graph, the map and the tabs and returns True. The
    ''' file path serves as both the LoadedTraces key and the curve label, which is how the
    ''' double-click handler later finds the trace's colour and unloads it. Callers are expected to
    ''' keep at most two traces loaded; the double-click handler checks this before calling.
    ''' </summary>
    Public Function LoadTelcordiaTraceFromPath(path As String) As Boolean
        If Not File.Exists(path) Then
            Return False
        End If

        Dim NewTrace = New OTDR_Trace_Class(path)
        If Not NewTrace.Load() Then
            Return False
        End If

        ' Count is read after this Add. A count of 1 means this is the first (primary) trace, and
        ' a count of 2 means it is the secondary trace.
        OTDR.Graph.LoadedTraces.Add(NewTrace, NewTrace.FilePath)


        Dim TraceColor As Color = Color.Red
        If OTDR.Graph.LoadedTraces.Count = 2 Then
            TraceColor = Color.Blue
            OTDR.Graph.SecondaryTrace = NewTrace

        Else
            'Add new cursors to the graph (must be added prior to changing primary trace)
            OTDR.Graph.Cursors(0).AddToGraph()
            OTDR.Graph.Cursors(1).AddToGraph()
        End If

        'Add new trace to graph and map.
        OTDR.Graph.GraphControl.GraphPane.AddCurve(NewTrace.FilePath, NewTrace.ZedGraph.PointList, TraceColor, SymbolType.Default)
        OTDR.Map.GraphControl.GraphPane.AddCurve(NewTrace.FilePath, NewTrace.ZedGraph.PointList, TraceColor, SymbolType.Default)

        'Update the trace's map and graph CurveItems.
        NewTrace.ZedGraph.CurveItem = OTDR.Graph.GraphControl.GraphPane.CurveList(NewTrace.FilePath)
        NewTrace.Map.CurveItem = OTDR.Map.GraphControl.GraphPane.CurveList(NewTrace.FilePath)

        ' Only the first trace loaded becomes primary. A second trace leaves the primary unchanged
        ' and is shown as the blue secondary.
        If OTDR.Graph.LoadedTraces.Count = 1 Then
            ChangePrimaryTrace(NewTrace)
        End If

        ' Pass/fail is set before the tabs are updated. Threshold and summary show the new trace,
        ' while measurement and schematic always show the primary trace.
        NewTrace.DeterminePassFail()
        OTDR.ThresholdTab.UpdateFromTrace(NewTrace)
        OTDR.SummaryTab.UpdateFromTrace(NewTrace)
        OTDR.MeasurementTab.UpdateFromTrace(OTDR.Graph.PrimaryTrace)

        'Update the graphs
        OTDR.Graph.Refresh()
        OTDR.Map.Refresh()

        OTDR.SchematicTab.CreateFromTrace(OTDR.Graph.PrimaryTrace, 20, 20)
        Tab_Schematic.Refresh()

        ' A scope image is only replaced when the new trace has one, so an earlier trace's image
        ' otherwise stays shown.
        If NewTrace.ScopeImage IsNot Nothing Then
            OTDR.ScopeTab.SetImage(NewTrace.ScopeImage)
        End If

        If NewTrace.ScopeImage2 IsNot Nothing Then
            OTDR.ScopeTab.SetImage2(NewTrace.ScopeImage2)
        End If

        ' Keeps the zoom scrollbar in step with the graph zoom after loading.
        UpdateZoomScrollbar()

        If NewTrace.LTSFile IsNot Nothing Then
            OTDR.LTSTab.Refresh()
        End If

        Return True
    End Function

    Private Function ListView_FileList_MouseDoubleClick_LoadTelcordiaTrace() As Boolean

        ' Loads the first selected item by reading its full path from Name.
        Dim SelectedItem As ListViewItem = ListView_FileList.SelectedItems(0)
        If SelectedItem Is Nothing Then
            Return False
        End If

        Return LoadTelcordiaTraceFromPath(SelectedItem.Name)

    End Function

    Private Sub ListView_FileList_MouseDoubleClick_UnloadTelcordiaTrace(Path As String)
        ' Collection lookup by key throws when the path is not present. The double-click handler
        ' checks Contains before calling this.
        UnloadTraceFromGraph(OTDR.Graph.LoadedTraces.Item(Path))
    End Sub


    Private Sub ListView_FileList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListView_FileList.ColumnClick
        ' Clicking the same column again flips the order. Clicking a new column starts ascending
        ' and remembers that column for the next click.
        If e.Column = ListView_FileList_LastColumnClicked Then
            If ListView_FileList.Sorting = SortOrder.Ascending Then
                ListView_FileList.Sorting = SortOrder.Descending
            Else
                ListView_FileList.Sorting = SortOrder.Ascending
            End If
        Else
            ListView_FileList.Sorting = SortOrder.Ascending
            ListView_FileList_LastColumnClicked = e.Column
        End If


        ' Each click assigns a new comparer that carries the column and order. Assigning
        ' ListViewItemSorter makes the ListView re-sort its items.
        If e.Column = 2 Or e.Column = 3 Or e.Column = 4 Then
            ' If 'length', 'unit index', or 'cable id' sort numerically
            ListView_FileList.ListViewItemSorter = New ListViewItemComparer_Numeric(e.Column, _
                                                             ListView_FileList.Sorting)
        ElseIf e.Column = 1 Then
            ' If 'time' sort by date
            ListView_FileList.ListViewItemSorter = New ListViewItemComparer_Date(e.Column, _
                                                             ListView_FileList.Sorting)
        Else
            'Otherwise sort as text
            ListView_FileList.ListViewItemSorter = New ListViewItemComparer(e.Column, _
                                                             ListView_FileList.Sorting)
        End If

    End Sub

    Private Sub ListView_ProjectList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListView_ProjectList.ColumnClick
        ' The same toggle as the file list, but one ProjectListComparer handles every column.
        If e.Column = ListView_ProjectList_LastColumnClicked Then
            If ListView_ProjectList.Sorting = SortOrder.Ascending Then
                ListView_ProjectList.Sorting = SortOrder.Descending
            Else
                ListView_ProjectList.Sorting = SortOrder.Ascending
            End If
        Else
            ListView_ProjectList.Sorting = SortOrder.Ascending
            ListView_ProjectList_LastColumnClicked = e.Column
        End If

        ListView_ProjectList.ListViewItemSorter = New ProjectListComparer(e.Column, _
                                                             ListView_ProjectList.Sorting)
    End Sub

    Private Sub ListView_FileList_ItemMouseHover(sender As Object, e As ListViewItemMouseHoverEventArgs) Handles ListView_FileList.ItemMouseHover

    End Sub

#End Region

#Region "Zoom Scrollbar"

    ''' <summary>
    ''' Does nothing while no primary trace is loaded. The mode is read from the button text, so
    ''' that text must be built from the same resource string and suffix. The scroll value is
    ''' divided by 10: for example, NewValue 25 gives a zoom of 2.5, and in X/Y mode both axes get
    ''' that value.
    ''' </summary>
    Public Sub VScrollBar1_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        If OTDR.Graph.PrimaryTrace Is Nothing Then
            Exit Sub
        End If

        If Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom + ": X/Y" Then
            OTDR.Graph.Zoom = e.NewValue / 10
            OTDR.Graph.ZoomY = e.NewValue / 10
        ElseIf Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom + ": X" Then
            OTDR.Graph.Zoom = e.NewValue / 10
        ElseIf Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom + ": Y" Then
            OTDR.Graph.ZoomY = e.NewValue / 10
        End If

        OTDR.Graph.Refresh()
        OTDR.Map.Refresh()

    End Sub

    ''' <summary>
    ''' Performs the inverse mapping. A zoom of 2.5 gives 25, which is converted to Integer on
    ''' assignment, and anything at or above Maximum is pinned to Maximum. In X/Y mode the bar
    ''' follows the X zoom only.
    ''' </summary>
    Public Sub UpdateZoomScrollbar()
        If Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom + ": X/Y" Or Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom + ": X" Then

            If OTDR.Graph.Zoom * 10 < VScrollBar1.Maximum Then
                VScrollBar1.Value = OTDR.Graph.Zoom * 10
            Else
                VScrollBar1.Value = VScrollBar1.Maximum
            End If
        ElseIf Button_ZoomScrollbarControl.Text = My.Resources.str_Zoom + ": Y" Then
            If OTDR.Graph.ZoomY * 10 < VScrollBar1.Maximum Then
                VScrollBar1.Value = OTDR.Graph.ZoomY * 10
            Else
                VScrollBar1.Value = VScrollBar1.Maximum
            End If
        End If
    End Sub

#End Region

End Class
