' Shared form state for the main window (test standard objects, toolbar buttons, serial port
' holders, graph overlays) plus routines that fill the project properties panel and the trace file
' list. ProjectProperties_Refresh loads the file returned by ProjectList_GetProjectFile into an
' InstrumentProject, copies its parameters, thresholds and notes into labels, then resizes the
' panel's tables. The one-argument FileList_AddNewEntry loads a trace, decides pass or fail and
' passes extracted strings to the seven-argument overload. That overload builds a ListViewItem
' whose subitems must be appended in column order: date, range, wavelength, pulse width, pass.
Imports System.IO
Imports ZedGraph
Imports ZedGraph.GraphPane

Partial Public Class frmMain
    Inherits Form

    'Application Wide Variables
    Public Shared Global_IOR_Adjustment As Double = 0.0001

    'Test Standards
    Public Shared STANDARD_ANSI_TIA_568_3_E_2022 As New TestStandardClass
    ''' <summary>
    ''' Shared fields, so every frmMain instance and any other code reading them use the same
    ''' TestStandardClass objects.
    ''' </summary>
    Public Shared STANDARD_ISO_IEC_14763_3_2014 As New TestStandardClass
    Public Shared STANDARD_ISO_IEC_11801_2017 As New TestStandardClass
    Public Shared STANDARD_EN_50173_2018 As New TestStandardClass

    Public Shared STANDARD_1G_SX_OM1 As New TestStandardClass
    Public Shared STANDARD_1G_SX_OM2 As New TestStandardClass
    Public Shared STANDARD_1G_LX_OMX As New TestStandardClass
    Public Shared STANDARD_10G_S_OM3 As New TestStandardClass
    Public Shared STANDARD_10G_S_OM4 As New TestStandardClass
    Public Shared STANDARD_10G_LX4_OMX As New TestStandardClass
    Public Shared STANDARD_40G_SR4_OM3 As New TestStandardClass
    Public Shared STANDARD_40G_SR4_OM4 As New TestStandardClass
    Public Shared STANDARD_100G_SR4_OM3 As New TestStandardClass
    Public Shared STANDARD_100G_SR4_OM4 As New TestStandardClass
    Public Shared STANDARD_100G_SR10_OM3 As New TestStandardClass
    Public Shared STANDARD_100G_SR10_OM4 As New TestStandardClass
    Public Shared STANDARD_1G_LX_SM As New TestStandardClass
    Public Shared STANDARD_10G_LX4_SM As New TestStandardClass
    Public Shared STANDARD_10G_E_SM As New TestStandardClass
    Public Shared STANDARD_10G_L_SM As New TestStandardClass
    Public Shared STANDARD_40G_LR4_SM As New TestStandardClass
    Public Shared STANDARD_100G_LR4_SM As New TestStandardClass

    'Project File Global Variables
    Public PathOfPrimaryLoadedFile As String = ""
    Public PathOfSecondaryLoadedFile As String = ""

    'Sort direction of listviews
    Private ListView_FileList_LastColumnClicked As Integer = 0
    ''' <summary>
    ''' Index of the last clicked column for each list view; both start at column 0.
    ''' </summary>
    Private ListView_ProjectList_LastColumnClicked As Integer = 0

    'Delayed Mode Change Signal
    Private ScrollTimerSecondTick As Boolean = False

    'BETA Test HardCode
    Private BetaVersion As Integer = 8
    Private TestVersion As Boolean = False

    'New File Dialog
    Dim WithEvents DialogExtender As New FileDialogExtender.FileDialogExtender

    'Menu Bar Elements
    'Toolbar Elements
    Private TSB_Open As New ToolStripButton
    Private TSB_Header As New ToolStripButton
    Private TSB_Connect As New ToolStripButton
    Private TSB_Download As New ToolStripButton
    Private TSB_DownloadLTS As New ToolStripButton
    Private TSB_Upload As New ToolStripButton
    Private TSB_LossMode As New ToolStripDropDownButton
    Private TSB_Unit As New ToolStripDropDownButton
    Private TSB_Zoom As New ToolStripDropDownButton

    'Serial Port Global Variables
    Private Connection As New ConnectionStruct
    Private PortNameIndexSave As Integer = 0
    ''' <summary>
    ''' In VB the bound in (0) is an upper bound, so this starts as a one-element byte array, not an
    ''' empty one.
    ''' </summary>
    Private DataReceived(0) As Byte
    Private SerialPortData As New MySerialPortWrapper

    'Sub Forms - 8000A VI
    Public VI_8100 As New frm8100VI
    Public ChangingSpliceZones As Boolean = False
    ''' <summary>
    ''' Starts at -1, a value no zero-based index can take.
    ''' </summary>
    Public CursorOnSplicePoint As Integer = -1
    Public MouseWheelControls As String = My.Resources.str_Zoom

    'Screen Scope
    Public ScopeImageStream As New IO.MemoryStream

    'OSA Plot Variables
    Public OSAFileData As New OSA_File_Class

    'Graph Toolbar Panel Elements
    Public ScaleLabel As New ToolStripLabel("Scale =")
    Public DashLabel As New ToolStripLabel("-")
    Public PassLabel As New ToolStripLabel("Pass Area =")
    Public SpanLabel As New ToolStripLabel("Span =")
    Public Seperator As New ToolStripSeparator

    'Optical Meter Plot Variables
    Public PassArea As New BoxObj(0, -25, 88, -10, Color.FromArgb(255, 240, 255, 240), Color.FromArgb(100, 0, 255, 0))
    Public FileNameText As New TextObj
    Public FileDateText As New TextObj
    Public NumChannelsText As New TextObj
    Public TotalPowerText As New TextObj
    Public MaxChannelText As New TextObj
    Public MinChannelText As New TextObj
    Public RngText As New TextObj
    Public AvgText As New TextObj

    'Print And Print Preview Variables

    'Enable Script Commands and LTS
    Public ScriptInterruptFlag As Boolean = True

    'LTS Main Interface Buttons
    Private TSB_LTS_JumpToLabel As New ToolStripLabel("Jump To File:")
    Private TSB_LTS_ShowWavelengthsLabel As New ToolStripLabel("Show Wavelengths:")
    Private TSB_LTS_ViewLabel As New ToolStripLabel("View:")

    'Serial Port Failed Warning - Used to Pop-Up warning message when serial port fails to detect USB device.
    Private SerialFailed As Boolean = False

    'Edit Root Variables - *****IMPORTANT********
    Private BrandedIcon As Icon = My.Resources.Application_Icon_Default
    Public Shared BrandedSplashImage As Image = My.Resources.splashscreenWELSAVO
    ''' <summary>
    ''' Built by plain string concatenation onto the Documents folder, so the leading backslash in
    ''' the literal supplies the separator.
    ''' </summary>
    Private BrandedDownloadFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments.ToString & "\WELSAVO\Download"

    ''' <summary>
    ''' InitializeComponent creates the designer controls; the field initializers above have already
    ''' run when it is called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub ProjectProperties_Refresh()
        Dim path = ProjectList_GetProjectFile()
        Dim project As New File_Selection_Interface.InstrumentProject
        project.Load(path)
        Me.Label_ProjectName.Text = project.Name

        Me.Label_ProjectWavelength.Text = project.Parameters.Wavelength
        Me.Label_ProjectRange.Text = project.Parameters.Range
        Me.Label_ProjectPulsewidth.Text = project.Parameters.PulseWidth
        Me.Label_ProjectAverages.Text = project.Parameters.Averages

        Me.Label_ProjectEventLossThresh.Text = project.Thresholds.LossThreshold
        Me.Label_ProjectEventLossReflectivity.Text = project.Thresholds.ReflectivityThreshold
        Me.Label_ProjectLinkLossThresh.Text = project.Thresholds.LinkLossThreshold
        Me.Label_ProjectSystemOLRThresh.Text = project.Thresholds.SystemORLThreshold

        Me.Label_ProjectCustomer.Text = project.Notes.CustomerName
        Me.Label_ProjectOperator.Text = project.Notes.OperatorName
        Me.Label_ProjectDate.Text = project.Notes.DateString
        Me.Label_ProjectFrom.Text = project.Notes.LocationFrom
        Me.Label_ProjectTo.Text = project.Notes.LocationTo

        ' Called last, so the tables fit the panel's current width after the labels are refilled.
        ProjectProperties_AutoSize()
    End Sub

    Public Sub ProjectProperties_AutoSize()
        ' Each table is kept 38 pixels narrower than the panel, e.g. a 300-pixel panel gives
        ' 262-pixel tables.
        Me.TableLayoutPanel_ProjectParameters.Width = Me.Panel_ProjectProperties.Width - 38
        Me.TableLayoutPanel_ProjectThresholds.Width = Me.Panel_ProjectProperties.Width - 38
        Me.TableLayoutPanel_ProjectNotes.Width = Me.Panel_ProjectProperties.Width - 38
    End Sub

    ''' <summary>
    ''' Each FileList_Item_Set* helper appends a new subitem instead of writing to a fixed index, so
    ''' the column a value lands in depends only on call order. The item's Text is subitem 0, so the
    ''' first call here fills subitem 1.
    ''' </summary>
    Public Sub FileList_Item_SetDate(ByRef item As ListViewItem, ByVal _date As String)
        item.SubItems.Add(_date)
    End Sub

    Public Sub FileList_Item_SetRange(ByRef item As ListViewItem, ByVal range As String)
        item.SubItems.Add(range)
    End Sub

    Public Sub FileList_Item_SetWavelength(ByRef item As ListViewItem, ByVal wl As String)
        item.SubItems.Add(wl)
    End Sub

    Public Sub FileList_Item_SetPulseWidth(ByRef item As ListViewItem, ByVal pw As String)
        item.SubItems.Add(pw)
    End Sub

    Public Sub FileList_Item_SetPass(ByRef item As ListViewItem, ByVal pass As String)
        item.SubItems.Add(pass)
    End Sub


    ''' <summary>
    ''' Entry point for a path alone; it derives every column value from the loaded trace.
    ''' </summary>
    Public Sub FileList_AddNewEntry(path As String)
        Dim trace As New OTDR_Trace_Class(path)
        ' When Load returns False, no item is added and the caller gets no indication.
        If trace.Load Then
            ' Called before trace.Pass is read below, so the pass column reflects this evaluation.
            trace.DeterminePassFail()
            Dim name As String = IO.Path.GetFileName(path)
            ' Keeps only the text before the first space of TestDate, e.g. "A B" gives "A"; a
            ' value with no space is kept whole.
            Dim _date As String = trace.Header.TestDate.Split(" "c)(0)
            Dim _range As String = trace.RangeString
            FileList_AddNewEntry(path, name, _date, _range, trace.WavelengthString, trace.PulseWidthString, trace.Pass)
        End If
    End Sub
    Public Sub FileList_AddNewEntry(path As String, name As String, _date As String, range As String, wl As String, pw As String, pass As Boolean)
        Dim item As New ListViewItem
        ' The full path goes into Name, which ListView uses as the item key, while only the file
        ' name is displayed. Nothing here checks for an existing key, so adding the same path
        ' twice gives two rows.
        item.Name = path
        item.Text = name
        FileList_Item_SetDate(item, _date)
        FileList_Item_SetRange(item, range)
        FileList_Item_SetWavelength(item, wl)
        FileList_Item_SetPulseWidth(item, pw)
        ' The Boolean is shown as the localized resource text for pass or fail, not as True or
        ' False.
        If pass Then
            FileList_Item_SetPass(item, My.Resources.str_Pass)
        Else
            FileList_Item_SetPass(item, My.Resources.str_Fail)
        End If
        ' Appends at the end of the collection; any column sort order is not reapplied in this
        ' method.
        ListView_FileList.Items.Add(item)
    End Sub

End Class
