Option Explicit On

Imports ZedGraph
Imports System.IO
Imports MyToolbox
Imports System.IO.Ports
Imports System.Threading
Imports IxlaTra.Util

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variables and Constants"

    'Settings

    ''' <summary>
    ''' Every message goes to the base form first and then to the dialog extender, so the extender
    ''' can act on file and folder dialogs this form opens. The extender must exist before the first
    ''' message arrives.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        DialogExtender.WndProc(m)
    End Sub


    'Default Test Standards
    'General
    'Multimode
    'Singlemode

#End Region

    'Initializes components and objects
    Public Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Load default test standards
        InitializeDefaultTestStandards()

        'Apply branded app name and icon
        Me.Text = BrandedTitle
        Me.Icon = BrandedIcon

        'Initialize Class instance
        OTDR = New Class_OTDR(OTDR_Graph, OTDR_Map, OTDR_Preview)
        DebugPasswordCounter = 0

        'Force settings to save
        My.Application.SaveMySettingsOnExit = True

        'Prevent Main Form from crashing during data processes when called from other thread
        Control.CheckForIllegalCrossThreadCalls = False

        'Set Flash Drive connection status
        TSB_ConnectionStatus.Text = My.Resources.str_Disconnected
        TSB_ConnectionStatus.ToolTipText = My.Resources.str_Disconnected
        ScopeConnectionCheckTimer.Enabled = True

        'Clear menus
        InitializeMenus()

        'Refresh labels
        OTDR.Graph.Refresh_Cursors()
        InitializeOSAGraph()

        'Load default file directory on first run
        If My.Settings.FirstRun Then
            ' The default path ends in a backslash, and later code builds file paths from it as
            ' given.
            My.Settings.FileDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Downloads\"
            If Not Directory.Exists(My.Settings.FileDirectory) Then
                Directory.CreateDirectory(My.Settings.FileDirectory)
            End If
            My.Settings.FirstRun = False
        End If
        ' This repairs the setting when the saved folder was deleted or renamed since the last
        ' run. After this block the folder exists unless CreateDirectory threw.
        If Not Directory.Exists(My.Settings.FileDirectory) Then
            My.Settings.FileDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\PriteNor v2\Downloads\"
            If Not Directory.Exists(My.Settings.FileDirectory) Then
                Directory.CreateDirectory(My.Settings.FileDirectory)
            End If
        End If

        'Allows passing the default files/download folder to be configured on the command line.
        'If that fails, then the program will start with the previous settings/downloads folder instead.
        ApplyFileDirectoryArgument()

        'Load files on startup
        FileList_Refresh()

        'Refresh tooltips
        OTDR.EventTable.Refresh()

        'Improve screen framerate
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        'Set all sections to not visible
        Tab_Control.TabPages.Remove(TLS_Tab_Page)
        ' Removing pages renumbers the ones that remain. MenuBar_Update and ToolBar_Update choose
        ' their behaviour by SelectedIndex, so adding or removing pages here changes which tab
        ' each index means.
        Tab_Control.TabPages.Remove(OSA_Tab_Page)
        Tab_Control.TabPages.Remove(LTS_Tab_Page)

        'Remove cursor management window for the OSA
        TabControl1.TabPages.RemoveAt(0)

        'Set labels
        CursorLabels_Update()

        'Update
        Me.Refresh()

        'Start timer to run 1 time
        MainLoadTimer.Start()

    End Sub

    ''' <summary>
    ''' Each call replaces the shared objects, so a reference taken before a second call keeps the
    ''' old limits. Only limits passed to SetAndEnable are enabled; every other limit keeps the
    ''' TestStandardClass default.
    ''' </summary>
    Public Sub InitializeDefaultTestStandards()

        'ANSI/TIA 568.3E: 2022
        STANDARD_ANSI_TIA_568_3_E_2022 = New TestStandardClass()
        ' The general standards give a per-event loss in dB and a fibre attenuation in dB/km. For
        ' example, 3.0 dB/km at 850 nm over 0.3 km allows 0.9 dB of fibre loss.
        STANDARD_ANSI_TIA_568_3_E_2022.Name = "ANSI/TIA 568.3-E: 2022"
        STANDARD_ANSI_TIA_568_3_E_2022.maxConnectorLoss.SetAndEnable(0.75)               'dB
        STANDARD_ANSI_TIA_568_3_E_2022.maxSpliceLoss.SetAndEnable(0.3)                   'dB
        STANDARD_ANSI_TIA_568_3_E_2022.maxAttenuationAt850.SetAndEnable(3.0)               'dB/km
        STANDARD_ANSI_TIA_568_3_E_2022.maxAttenuationAt1300.SetAndEnable(1.5)              'dB/km
        STANDARD_ANSI_TIA_568_3_E_2022.maxAttenuationAt1310.SetAndEnable(0.4)              'dB/km
        STANDARD_ANSI_TIA_568_3_E_2022.maxAttenuationAt1550.SetAndEnable(0.4)              'dB/km

        'ISO/IEC 14763-3: 2014
        STANDARD_ISO_IEC_14763_3_2014 = New TestStandardClass()
        STANDARD_ISO_IEC_14763_3_2014.Name = "ISO/IEC 14763-3: 2014"
        STANDARD_ISO_IEC_14763_3_2014.maxConnectorLoss.SetAndEnable(0.75)               'dB
        STANDARD_ISO_IEC_14763_3_2014.maxSpliceLoss.SetAndEnable(0.3)                   'dB
        STANDARD_ISO_IEC_14763_3_2014.maxAttenuationAt850.SetAndEnable(3.5)               'dB/km
        STANDARD_ISO_IEC_14763_3_2014.maxAttenuationAt1300.SetAndEnable(1.5)              'dB/km
        STANDARD_ISO_IEC_14763_3_2014.maxAttenuationAt1310.SetAndEnable(1.0)             'dB/km
        STANDARD_ISO_IEC_14763_3_2014.maxAttenuationAt1550.SetAndEnable(1.0)             'dB/km

        'ISO/IEC 11801-2017
        STANDARD_ISO_IEC_11801_2017 = New TestStandardClass()
        STANDARD_ISO_IEC_11801_2017.Name = "ISO/IEC 11801-2017"
        STANDARD_ISO_IEC_11801_2017.maxConnectorLoss.SetAndEnable(0.75)               'dB
        STANDARD_ISO_IEC_11801_2017.maxSpliceLoss.SetAndEnable(0.3)                   'dB
        STANDARD_ISO_IEC_11801_2017.maxAttenuationAt850.SetAndEnable(3.5)               'dB/km
        STANDARD_ISO_IEC_11801_2017.maxAttenuationAt1300.SetAndEnable(1.5)              'dB/km
        STANDARD_ISO_IEC_11801_2017.maxAttenuationAt1310.SetAndEnable(1.0)             'dB/km
        STANDARD_ISO_IEC_11801_2017.maxAttenuationAt1550.SetAndEnable(1.0)             'dB/km

        'EN 50173: 2018
        STANDARD_EN_50173_2018 = New TestStandardClass()
        STANDARD_EN_50173_2018.Name = "EN 50173: 2018"
        STANDARD_EN_50173_2018.maxConnectorLoss.SetAndEnable(0.75)               'dB
        STANDARD_EN_50173_2018.maxSpliceLoss.SetAndEnable(0.3)                   'dB
        STANDARD_EN_50173_2018.maxAttenuationAt850.SetAndEnable(3.5)               'dB/km
        STANDARD_EN_50173_2018.maxAttenuationAt1300.SetAndEnable(1.5)              'dB/km
        STANDARD_EN_50173_2018.maxAttenuationAt1310.SetAndEnable(1.0)             'dB/km
        STANDARD_EN_50173_2018.maxAttenuationAt1550.SetAndEnable(1.0)             'dB/km

        '1G-SX OM1
        STANDARD_1G_SX_OM1 = New TestStandardClass()
        ' Ethernet entries give a maximum length in km and a total link loss in dB at one
        ' wavelength. For example, a 0.3 km 10G-S OM4 link with 3.1 dB at 850 nm is within the 0.4
        ' km length but over the 2.9 dB loss limit.
        STANDARD_1G_SX_OM1.Name = "1G-SX OM1"
        STANDARD_1G_SX_OM1.maxLength.SetAndEnable(0.275)                'km
        STANDARD_1G_SX_OM1.maxLinkLossAt850.SetAndEnable(2.6)          'dB

        '1G-SX OM2
        STANDARD_1G_SX_OM2 = New TestStandardClass()
        STANDARD_1G_SX_OM2.Name = "1G-SX OM2"
        STANDARD_1G_SX_OM2.maxLength.SetAndEnable(0.55)                'km
        STANDARD_1G_SX_OM2.maxLinkLossAt850.SetAndEnable(3.6)          'dB

        '1G-LX OMx
        STANDARD_1G_LX_OMX = New TestStandardClass()
        STANDARD_1G_LX_OMX.Name = "1G-LX OMx"
        STANDARD_1G_LX_OMX.maxLength.SetAndEnable(0.55)                'km
        STANDARD_1G_LX_OMX.maxLinkLossAt1300.SetAndEnable(2.3)          'dB

        '10G-S OM3
        STANDARD_10G_S_OM3 = New TestStandardClass()
        STANDARD_10G_S_OM3.Name = "10G-S OM3"
        STANDARD_10G_S_OM3.maxLength.SetAndEnable(0.3)                'km
        STANDARD_10G_S_OM3.maxLinkLossAt850.SetAndEnable(2.6)          'dB

        '10G-S OM4
        STANDARD_10G_S_OM4 = New TestStandardClass()
        STANDARD_10G_S_OM4.Name = "10G-S OM4"
        STANDARD_10G_S_OM4.maxLength.SetAndEnable(0.4)                'km
        STANDARD_10G_S_OM4.maxLinkLossAt850.SetAndEnable(2.9)          'dB

        '10G-LX4 OMx
        STANDARD_10G_LX4_OMX = New TestStandardClass()
        STANDARD_10G_LX4_OMX.Name = "10G-LX4 OMx"
        STANDARD_10G_LX4_OMX.maxLength.SetAndEnable(0.3)                'km
        STANDARD_10G_LX4_OMX.maxLinkLossAt1300.SetAndEnable(2.0)       'dB

        '40G-SR4 OM3
        STANDARD_40G_SR4_OM3 = New TestStandardClass()
        STANDARD_40G_SR4_OM3.Name = "40G-SR4 OM3"
        STANDARD_40G_SR4_OM3.maxLength.SetAndEnable(0.1)                'km
        STANDARD_40G_SR4_OM3.maxLinkLossAt850.SetAndEnable(1.9)          'dB

        '40G-SR4 OM4
        STANDARD_40G_SR4_OM4 = New TestStandardClass()
        STANDARD_40G_SR4_OM4.Name = "40G-SR4 OM4"
        STANDARD_40G_SR4_OM4.maxLength.SetAndEnable(0.15)                'km
        STANDARD_40G_SR4_OM4.maxLinkLossAt850.SetAndEnable(1.5)          'dB

        '100G-SR4 OM3
        STANDARD_100G_SR4_OM3 = New TestStandardClass()
        STANDARD_100G_SR4_OM3.Name = "100G-SR4 OM3"
        STANDARD_100G_SR4_OM3.maxLength.SetAndEnable(0.07)                'km
        STANDARD_100G_SR4_OM3.maxLinkLossAt850.SetAndEnable(1.9)          'dB

        '100G-SR4 OM4
        STANDARD_100G_SR4_OM4 = New TestStandardClass()
        STANDARD_100G_SR4_OM4.Name = "100G-SR4 OM4"
        STANDARD_100G_SR4_OM4.maxLength.SetAndEnable(0.1)                'km
        STANDARD_100G_SR4_OM4.maxLinkLossAt850.SetAndEnable(1.9)          'dB

        '100G-SR10 OM3
        STANDARD_100G_SR10_OM3 = New TestStandardClass()
        STANDARD_100G_SR10_OM3.Name = "100G-SR10 OM3"
        STANDARD_100G_SR10_OM3.maxLength.SetAndEnable(0.1)                'km
        STANDARD_100G_SR10_OM3.maxLinkLossAt850.SetAndEnable(1.9)          'dB

        '100G-SR10 OM4
        STANDARD_100G_SR10_OM4 = New TestStandardClass()
        STANDARD_100G_SR10_OM4.Name = "100G-SR10 OM4"
        STANDARD_100G_SR10_OM4.maxLength.SetAndEnable(0.15)                'km
        STANDARD_100G_SR10_OM4.maxLinkLossAt850.SetAndEnable(1.5)          'dB

        '1G-LX SM
        STANDARD_1G_LX_SM = New TestStandardClass()
        STANDARD_1G_LX_SM.Name = "1G-LX SM"
        STANDARD_1G_LX_SM.maxLength.SetAndEnable(5)                'km
        STANDARD_1G_LX_SM.maxLinkLossAt1310.SetAndEnable(4.5)          'dB

        '10G-LX4 SM
        STANDARD_10G_LX4_SM = New TestStandardClass()
        STANDARD_10G_LX4_SM.Name = "10G-LX4 SM"
        STANDARD_10G_LX4_SM.maxLength.SetAndEnable(10)                'km
        STANDARD_10G_LX4_SM.maxLinkLossAt1310.SetAndEnable(6.3)          'dB

        '10G-E SM
        STANDARD_10G_E_SM = New TestStandardClass()
        STANDARD_10G_E_SM.Name = "10G-E SM"
        STANDARD_10G_E_SM.maxLength.SetAndEnable(40)                'km
        STANDARD_10G_E_SM.maxLinkLossAt1550.SetAndEnable(11)          'dB

        '10G-L SM
        STANDARD_10G_L_SM = New TestStandardClass()
        STANDARD_10G_L_SM.Name = "10G-L SM"
        STANDARD_10G_L_SM.maxLength.SetAndEnable(10)                'km
        STANDARD_10G_L_SM.maxLinkLossAt1310.SetAndEnable(6.2)          'dB

        '40G-LR4 SM
        STANDARD_40G_LR4_SM = New TestStandardClass()
        STANDARD_40G_LR4_SM.Name = "40G-LR4 SM"
        STANDARD_40G_LR4_SM.maxLength.SetAndEnable(10)                'km
        STANDARD_40G_LR4_SM.maxLinkLossAt1310.SetAndEnable(6.7)          'dB

        '100G-LR4
        STANDARD_100G_LR4_SM = New TestStandardClass()
        STANDARD_100G_LR4_SM.Name = "100G-LR4 SM"
        STANDARD_100G_LR4_SM.maxLength.SetAndEnable(10)                'km
        STANDARD_100G_LR4_SM.maxLinkLossAt1310.SetAndEnable(6.3)          'dB

    End Sub

    ''' <summary>
    ''' This runs once, after Load has returned and the message loop has started, so the splash
    ''' screen can be closed and message boxes shown over the visible form.
    ''' </summary>
    Public Sub AfterMainLoad_Handle(sender As Object, e As EventArgs) Handles MainLoadTimer.Tick

        'Disable Timer to prevent overloading
        MainLoadTimer.Stop()
        ' The timer is one-shot. It is stopped before disposal so Tick cannot run again, and it
        ' must not be restarted after Dispose.
        MainLoadTimer.Dispose()

        'Close splash screen
        My.Forms.SplashScreen.Close()
        Me.BringToFront()

        'Initialize Port Variables
        Connection.Connected = False
        Connection.PortName = "COM1"
        Connection.BaudRate = 115200
        ' This is a snapshot of the ports present at this moment, and it is empty when the machine
        ' has no serial ports. The connection defaults to COM1 at 115200 baud until it is changed.
        PortNamesListSave = SerialPort.GetPortNames()

        'Check to see if file script exists and load it to program
        LastScriptPath = Application.StartupPath & "\last_script.txt"
        ' Scripts load only when last_script.txt sits next to the executable. If the file is
        ' absent, nothing is loaded.
        If File.Exists(LastScriptPath) Then
            LoadScripts(LastScriptPath)
        End If

        'Load Settings
        ' The toolbar handlers skip the unit already current, so the kept unit is ticked here.
        If My.Settings.Units = UoM.Unit.KILOFEET Then ChangeDistanceUnit(UoM.Unit.KILOMETERS, UoM.Unit.KILOFEET)
        If My.Settings.Units = UoM.Unit.MILES Then ChangeDistanceUnit(UoM.Unit.KILOMETERS, UoM.Unit.MILES)

        'READ SAVE TRAIL
        If Not My.Settings.FirstRun Then
            ' If the saved folder cannot be created, fall back to BrandedDownloadFolder. Setting
            ' FirstRun makes the next Load replace the folder again with the Documents path.
            Try
                If Not Directory.Exists(My.Settings.FileDirectory) Then Directory.CreateDirectory(My.Settings.FileDirectory)
            Catch ex As Exception
                My.Settings.FileDirectory = BrandedDownloadFolder
                My.Settings.FirstRun = True
            End Try
        End If

        'Resize application
        ResizeApplication()

        'Show warning if debug version (must add to avoid crash during compile)
        Try
            ' Any exception from showing this warning is swallowed, so startup always carries on.
            If TestVersion Then MessageBox.Show(My.Resources.str_TestVersionWarning, My.Resources.str_Warning)
        Catch ex As Exception
        End Try

    End Sub

    Public Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Save Settings
        My.Settings.Save()

        'Ends background workers
        If BackgroundWorker_UpdateFileList.IsBusy Then

            'Ends background thread if still running,
            'but doesn't kill it in case doing this causes
            'file corruption and crash problems.
            BackgroundWorker_UpdateFileList.CancelAsync()
            ' DoEvents keeps the message loop running so the worker's completion can be handled
            ' and IsBusy can drop. This loop returns only once the worker stops, so the worker has
            ' to check CancellationPending, or closing waits for it to finish.
            Do Until BackgroundWorker_UpdateFileList.IsBusy = False
                My.Application.DoEvents()
            Loop

        End If

        'Close difference connections to serial port cleanly.
        If Not ConnectionManagerThread Is Nothing Then
            ' The single 0x04 byte is sent only while Connected is set, and the manager thread is
            ' aborted only after that write.
            If Connection.Connected Then
                'Send disconnect button
                SerialPort1.Write(New Byte(0) {&H4}, 0, 1)
            End If

            'Open or start main port connection (MUST BE LAST STEP)
            If ConnectionManagerThread.IsAlive Then ConnectionManagerThread.Abort()
        End If

        'Close any open secondary port
        If SerialPort1 IsNot Nothing And SafeBaseStream IsNot Nothing Then
            ' A port that is still open is closed here. Otherwise only the finalizer of the kept
            ' base stream is suppressed. Both references are then cleared so that a second pass
            ' skips this block.
            If SerialPort1.IsOpen Then
                SerialPort1.Close()
            Else                                        'Release unmanaged resources
                GC.SuppressFinalize(SafeBaseStream)
            End If
            SerialPort1 = Nothing
            SafeBaseStream = Nothing
        End If


    End Sub

    ''' <summary>
    ''' A Nothing result means no argument was given and the setting is left alone. Because Load
    ''' calls this after its folder check, a valid argument wins, and a missing folder keeps the
    ''' folder Load already checked or created.
    ''' </summary>
    Private Sub ApplyFileDirectoryArgument()

        'Allows passing the file directory to this program via the command line. 
        'This is intended to allow the installer to set the download folder, which
        'can then pass the folder that the user has chosen via Microsoft Transform (.mst) files.
        'This allows this function to be used as part of a mass roll-out, while allowing 
        'customers to choose their own download folder.
        'IMPORTANT: This text should be added to the Properties > Debug Tab > Command Line Arguments.
        ' Example: -download="C:\My Files"

        Dim DownloadFolder As String = ParseFileDirectoryArgument(My.Application.CommandLineArgs)

        If DownloadFolder IsNot Nothing Then
            If Directory.Exists(DownloadFolder) Then
                My.Settings.FileDirectory = DownloadFolder
            Else

                Dim msg As String = "The folder passed on the command line does not exist:" & vbNewLine & vbNewLine &
                    DownloadFolder & vbNewLine & vbNewLine &
                    "The previous file list folder will be used instead."

                MessageBox.Show(msg, My.Resources.str_Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

#Region "Application Tabs"

    'Calls this section on change of Tabs
    Public Sub Tab_Control_Click(sender As Object, e As TabControlEventArgs) Handles Tab_Control.Selected

        ' Layout is suspended so that clearing and refilling the menu, the tool bar and the file
        ' list does not lay the form out several times.
        Me.SuspendLayout()

        'Determine whether to show or hide menu buttons
        MenuBar_Update()

        'Update Tool Bar
        ToolBar_Update()

        'Update file list
        FileList_Refresh()

        Me.ResumeLayout()

    End Sub

    Public Sub MenuBar_Update()

        ' The menu is cleared on every tab change, and only index 0 rebuilds it. For any other
        ' index it stays empty.
        MainMenu.Items.Clear()

        'Significant effort is required to show different menu options dynamically.
        'Don't re-populate the menu if it is not faster than just adding all
        'menu options by default.

        If Tab_Control.SelectedIndex = 0 Then
            'OLTS: All menu buttons (already default - no change required)
            OTDR_DrawMenuBar()
        ElseIf Tab_Control.SelectedIndex = 1 Then
            'OSA
            'no change required

        ElseIf Tab_Control.SelectedIndex = 2 Then
            'OTDR

        End If
    End Sub

    Public Sub ToolBar_Update()

        ' The tool bar is cleared in the same way, and only index 0 redraws it.
        MainToolStrip.Items.Clear()

        If Tab_Control.SelectedIndex = 0 Then
            OTDR_DrawToolBar()
        ElseIf Tab_Control.SelectedIndex = 1 Then
            'OSA
            'no change required

        ElseIf Tab_Control.SelectedIndex = 2 Then
            'OTDR

        End If
    End Sub

#End Region

#Region "Control Boxes (Misc Buttons)"

    Public WithEvents TSB_LTS_chk1300 As New ToolStripButton
    Public WithEvents TSB_LTS_chk1310 As New ToolStripButton
    Public WithEvents TSB_LTS_chk1490 As New ToolStripButton
    Public WithEvents TSB_LTS_chk1550 As New ToolStripButton
    Public WithEvents TSB_LTS_chk1625 As New ToolStripButton
    Public WithEvents TSB_LTS_ViewButton As New ToolStripButton
#End Region

End Class
