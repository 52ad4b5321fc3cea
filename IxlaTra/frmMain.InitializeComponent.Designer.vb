Partial Class frmMain

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.ScrollTimer_GraphCursorDrag = New System.Windows.Forms.Timer(Me.components)
        Me.ScrollTimer_MapCursorDrag = New System.Windows.Forms.Timer(Me.components)
        Me.MainLoadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FileListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectionManagerTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FileSystemWatcher = New System.IO.FileSystemWatcher()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.LocateOnDiskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.StatsCollapseButton = New System.Windows.Forms.PictureBox()
        Me.ToolTip_Connection = New System.Windows.Forms.ToolTip(Me.components)
        Me.EventContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddEvent_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Process1 = New System.Diagnostics.Process()
        Me.LTSContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LTS_CM_AssociateWithTrace = New System.Windows.Forms.ToolStripMenuItem()
        Me.LTS_CM_Cancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tab_Control = New System.Windows.Forms.TabControl()
        Me.OTDR_Tab_Page = New System.Windows.Forms.TabPage()
        Me.OSA_Tab_Page = New System.Windows.Forms.TabPage()
        Me.ScreenshotPictureBox = New System.Windows.Forms.PictureBox()
        Me.StatsExpandButton = New System.Windows.Forms.PictureBox()
        Me.Stats = New System.Windows.Forms.DataGridView()
        Me.Table = New System.Windows.Forms.DataGridView()
        Me.OSA_Graph = New ZedGraph.ZedGraphControl()
        Me.StatsExpanded = New System.Windows.Forms.DataGridView()
        Me.TLS_Tab_Page = New TabPage()
        Me.TLS_AddToSub3_Button = New Button()
        Me.TLS_AddToSub2_Button = New Button()
        Me.TLS_AddToSub1_Button = New Button()
        Me.TLS_Sub3_TextBox = New TextBox()
        Me.TLS_Sub2_TextBox = New TextBox()
        Me.TLS_Sub1_TextBox = New TextBox()
        Me.TLS_Script_TextBox = New TextBox()
        Me.TLS_Parameter4_TextBox = New TextBox()
        Me.TLS_Parameter3_TextBox = New TextBox()
        Me.TLS_Parameter2_TextBox = New TextBox()
        Me.TLS_Parameter1_TextBox = New TextBox()
        Me.TLS_CommandHistory_ListBox = New System.Windows.Forms.ListBox()
        Me.TLS_RunScript_Button = New System.Windows.Forms.Button()
        Me.TLS_AddToScript_Button = New System.Windows.Forms.Button()
        Me.TLS_History_Label = New System.Windows.Forms.Label()
        Me.TLS_Script_Label = New System.Windows.Forms.Label()
        Me.TLS_Parameter4_Label = New System.Windows.Forms.Label()
        Me.TLS_Parameter2_Label = New System.Windows.Forms.Label()
        Me.TLS_Parameter3_Label = New System.Windows.Forms.Label()
        Me.TLS_Parameter1_Label = New System.Windows.Forms.Label()
        Me.TLS_SelectCommand_Label = New System.Windows.Forms.Label()
        Me.TLS_Command_ComboBox = New System.Windows.Forms.ComboBox()
        Me.LTS_Tab_Page = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.c850 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.c1300 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.c1310 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.c1490 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.c1550 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.c1625 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cComments = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ScopeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewScopeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Event_ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.RefreshAnalysis_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListRed = New System.Windows.Forms.ImageList(Me.components)
        Me.LTS_CM_AssociateWithFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewLinkedLTSDataMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectLinkedLTSDataMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer5 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer6 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer7 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer8 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer9 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer10 = New System.Windows.Forms.SplitContainer()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.SerialPort2 = New System.IO.Ports.SerialPort(Me.components)
        Me.ScopeConnectionCheckTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog_ScopeSave = New System.Windows.Forms.FolderBrowserDialog()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.ImageListGreen = New System.Windows.Forms.ImageList(Me.components)
        Me.ListView_FileList = New System.Windows.Forms.ListView()
        Me.FileListColumn_Name = New System.Windows.Forms.ColumnHeader()
        Me.FileListColumn_Date = New System.Windows.Forms.ColumnHeader()
        Me.FileListColumn_Range = New System.Windows.Forms.ColumnHeader()
        Me.FileList_ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FileList_ContextMenuStrip_Refresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileList_ContextMenuStrip_LocateOnDisk = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextBox_FileListDirectory = New System.Windows.Forms.TextBox()
        Me.FileListColumn_Wavelength = New System.Windows.Forms.ColumnHeader()
        Me.ContextMenuStrip_FileListDirectoryTextBox = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectDirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenDirectoryInExplorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileListColumn_PulseWidth = New System.Windows.Forms.ColumnHeader()
        Me.LinkList = New System.Windows.Forms.ListView()
        Me.ColumnNumber = New System.Windows.Forms.ColumnHeader()
        Me.ColumnPF = New System.Windows.Forms.ColumnHeader()
        Me.ColumnDistance = New System.Windows.Forms.ColumnHeader()
        Me.ColumnSplice = New System.Windows.Forms.ColumnHeader()
        Me.Column2pt = New System.Windows.Forms.ColumnHeader()
        Me.ColumnDBperKM = New System.Windows.Forms.ColumnHeader()
        Me.ColumnType = New System.Windows.Forms.ColumnHeader()
        Me.ListView_EventList = New System.Windows.Forms.ListView()
        Me.ColumnHeader_EventID = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader_Distance = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader_EventLoss = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader_dBPerDist = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader_Type = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader_PassFaill = New System.Windows.Forms.ColumnHeader()
        Me.OTDR_Map = New ZedGraph.ZedGraphControl()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.OTDR_Graph = New ZedGraph.ZedGraphControl()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.Tab_Identification = New System.Windows.Forms.TabPage()
        Me.Tab_Summary = New System.Windows.Forms.TabPage()
        Me.Tab_Thresholds = New System.Windows.Forms.TabPage()
        Me.Tab_EventTable = New System.Windows.Forms.TabPage()
        Me.Tab_Schematic = New System.Windows.Forms.TabPage()
        Me.PictureBox_Schematic = New System.Windows.Forms.PictureBox()
        Me.Panel_OTDRGraph = New System.Windows.Forms.Panel()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ColumnHeader_Reflectance = New System.Windows.Forms.ColumnHeader()
        Me.Event_ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ThisEvent_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModifyEvent_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveEvent_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetEndEvent_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecalculateEventLoss_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThisSpan_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetLaunch_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip_MouseWheelMode = New System.Windows.Forms.ToolTip(Me.components)
        Me.OTDR_Preview = New ZedGraph.ZedGraphControl()
        Me.Tab_Measurements = New System.Windows.Forms.TabPage()
        Me.FileListColumn_Pass = New System.Windows.Forms.ColumnHeader()
        Me.ListView_ProjectList = New System.Windows.Forms.ListView()
        Me.Column_ProjectName = New System.Windows.Forms.ColumnHeader()
        Me.Column_NumFiles = New ColumnHeader()
        Me.Column_Date = New ColumnHeader()
        Me.Panel_ProjectProperties = New Panel()
        Me.Label_ProjectName = New Label()
        Me.Label_ProjectWavelengthStatic = New Label()
        Me.Label_ProjectWavelength = New Label()
        Me.Label_ProjectRangeStatic = New Label()
        Me.Label_ProjectRange = New Label()
        Me.Label_ProjectPulsewidth = New Label()
        Me.Label_ProjectPulsewidthStatic = New Label()
        Me.Label_ProjectAverages = New Label()
        Me.Label_ProjectAveragesStatic = New Label()
        Me.TableLayoutPanel_ProjectParameters = New TableLayoutPanel()
        Me.Label_ProjectParameters = New Label()
        Me.Label_ProjectThresholds = New Label()
        Me.TableLayoutPanel_ProjectThresholds = New TableLayoutPanel()
        Me.Label_ProjectLossThreshStatic = New Label()
        Me.Label_ProjectEventLossReflectivityStatic = New Label()
        Me.Label_ProjectSystemOLRThresh = New Label()
        Me.Label_ProjectLinkLossThreshStatic = New Label()
        Me.Label_ProjectLinkLossThresh = New Label()
        Me.Label_ProjectSystemORLThreshStatic = New Label()
        Me.Label_ProjectEventLossThresh = New Label()
        Me.Label_ProjectEventLossReflectivity = New Label()
        Me.TableLayoutPanel_ProjectNotes = New TableLayoutPanel()
        Me.Label_ProjectOperatorStatic = New Label()
        Me.Label_ProjectCustomerStatic = New Label()
        Me.Label_ProjectFrom = New Label()
        Me.Label_ProjectDateStatic = New Label()
        Me.Label_ProjectDate = New Label()
        Me.Label_ProjectFromStatic = New Label()
        Me.Label_ProjectOperator = New Label()
        Me.Label_ProjectCustomer = New Label()
        Me.Label1 = New Label()
        Me.Label_ProjectToStatic = New Label()
        Me.Label_ProjectTo = New Label()
        Me.Label2 = New Label()
        Me.Tab_Scope = New TabPage()
        Me.Label3 = New Label()
        Me.PictureBox_Scope = New PictureBox()
        Me.BackgroundWorker_UpdateFileList = New System.ComponentModel.BackgroundWorker()
        Me.Timer1 = New Timer(Me.components)
        Me.Tab_LTS = New TabPage()
        Me.DataGridView_LTS = New DataGridView()
        Me.Button_LTS_Measurement_Link = New Button()
        Me.SplitContainer3 = New SplitContainer()
        Me.Label_CursorB = New Label()
        Me.Label_CursorA = New Label()
        Me.SetReceive_ToolStripMenuItem = New ToolStripMenuItem()
        Me.Button_ZoomScrollbarControl = New Button()
        Me.LTS_DataGridView = New DataGridView()
        Me.TextBox_LTS_Image2_Label = New TextBox()
        Me.TextBox_LTS_Image1_Label = New TextBox()
        Me.PictureBox_LTS_Image2 = New PictureBox()
        Me.PictureBox_LTS_Image1 = New PictureBox()
        Me.Button_LTS_Image2_SelectClear = New Button()
        Me.Button_LTS_Image1_SelectClear = New Button()
        Me.TextBox_LTS_Customer = New TextBox()
        Me.Label7 = New Label()
        Me.TextBox_LTS_Company = New TextBox()
        Me.Label6 = New Label()
        Me.TextBox_LTS_Operator = New TextBox()
        Me.Label8 = New Label()
        Me.GroupBox_LTS_Images = New GroupBox()
        Me.GroupBox_LTS_Header = New GroupBox()
        Me.GroupBox_LTS_File = New GroupBox()
        Me.Label4 = New Label()
        Me.TextBox_LTS_Date = New TextBox()
        Me.Button_LTS_ApplyHeaderToFile = New Button()
        Me.Button_LTS_ApplyHeaderToAllFiles = New Button()
        Me.Label5 = New Label()
        Me.TextBox_LTS_FiberID = New TextBox()
        Me.TextBox_LTS_CableID = New TextBox()
        Me.Label9 = New Label()
        Me.TextBox_LTS_Notes = New TextBox()
        Me.Label10 = New Label()
        Me.Label11 = New Label()
        Me.TextBox_LTS_LocationFrom = New TextBox()
        Me.TextBox_LTS_LocationTo = New TextBox()
        Me.Label12 = New Label()
        Me.Label13 = New Label()
        Me.TextBox_LTS_FiberType = New TextBox()
        Me.TextBox_LTS_CableType = New TextBox()
        Me.Label14 = New Label()
        Me.OpenFileDialog_LTS = New OpenFileDialog()
        Me.Column_Wavelength = New DataGridViewTextBoxColumn()
        Me.Column_Absolute = New DataGridViewTextBoxColumn()
        Me.Column_Relative = New DataGridViewTextBoxColumn()
        Me.Column_Reference = New DataGridViewTextBoxColumn()
        Me.ColumnHeader_CumulativeLoss = New ColumnHeader()
        Me.Button_RemoveEvent = New Button()
        Me.Button_AddEvent = New Button()
        Me.Button_SetEventAsEOF = New Button()
        Me.Button_EventSetReceive = New Button()
        Me.Button_EventSetLaunch = New Button()
        Me.PictureBox_Scope2 = New PictureBox()
        Me.Label_ScopeImage2Filename = New Label()
        Me.Label_ScopeImage1Filename = New Label()
        Me.DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New DataGridViewTextBoxColumn()
        Me.PassFail = New DataGridViewTextBoxColumn()
        Me.Loss = New DataGridViewTextBoxColumn()
        Me.Budget = New DataGridViewTextBoxColumn()
        Me.Margin = New DataGridViewTextBoxColumn()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.SplitContainer5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer5.Panel1.SuspendLayout()
        Me.SplitContainer5.Panel2.SuspendLayout()
        Me.SplitContainer5.SuspendLayout()
        CType(Me.SplitContainer6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer6.Panel1.SuspendLayout()
        Me.SplitContainer6.Panel2.SuspendLayout()
        Me.SplitContainer6.SuspendLayout()
        CType(Me.SplitContainer10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer10.Panel1.SuspendLayout()
        Me.SplitContainer10.Panel2.SuspendLayout()
        Me.SplitContainer10.SuspendLayout()
        CType(Me.Stats, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Table, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatsExpanded, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_LTS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LTS_DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.Tab_Control.SuspendLayout()
        Me.OTDR_Tab_Page.SuspendLayout()
        Me.OSA_Tab_Page.SuspendLayout()
        Me.TLS_Tab_Page.SuspendLayout()
        Me.LTS_Tab_Page.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.Tab_EventTable.SuspendLayout()
        Me.Tab_Schematic.SuspendLayout()
        Me.Tab_Scope.SuspendLayout()
        Me.Tab_LTS.SuspendLayout()
        Me.Panel_OTDRGraph.SuspendLayout()
        Me.Panel_ProjectProperties.SuspendLayout()
        Me.TableLayoutPanel_ProjectParameters.SuspendLayout()
        Me.TableLayoutPanel_ProjectThresholds.SuspendLayout()
        Me.TableLayoutPanel_ProjectNotes.SuspendLayout()
        Me.GroupBox_LTS_File.SuspendLayout()
        Me.GroupBox_LTS_Header.SuspendLayout()
        Me.GroupBox_LTS_Images.SuspendLayout()
        Me.FileList_ContextMenuStrip.SuspendLayout()
        Me.ContextMenuStrip_FileListDirectoryTextBox.SuspendLayout()
        Me.EventContextMenu.SuspendLayout()
        Me.LTSContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Name = "MainMenu"
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Name = "MainToolStrip"
        '
        'ScrollTimer_GraphCursorDrag
        '
        Me.ScrollTimer_GraphCursorDrag.Interval = 200
        '
        'ScrollTimer_MapCursorDrag
        '
        Me.ScrollTimer_MapCursorDrag.Interval = 50
        '
        'MainLoadTimer
        '
        Me.MainLoadTimer.Interval = 100
        '
        'ConnectionManagerTimer
        '
        Me.ConnectionManagerTimer.Enabled = True
        Me.ConnectionManagerTimer.Interval = 10
        '
        'ScopeConnectionCheckTimer
        '
        Me.ScopeConnectionCheckTimer.Interval = 1000
        '
        'BackgroundWorker_UpdateFileList
        '
        Me.BackgroundWorker_UpdateFileList.WorkerReportsProgress = True
        Me.BackgroundWorker_UpdateFileList.WorkerSupportsCancellation = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Size = New System.Drawing.Size(1254, 712)
        Me.SplitContainer1.SplitterDistance = 300
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListView_FileList)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel_ProjectProperties)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListView_ProjectList)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TextBox_FileListDirectory)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Tab_Control)
        '
        'TextBox_FileListDirectory
        '
        Me.TextBox_FileListDirectory.ContextMenuStrip = Me.ContextMenuStrip_FileListDirectoryTextBox
        Me.TextBox_FileListDirectory.ContextMenu = Nothing 'Mono's own text box menu would stand before the strip
        Me.TextBox_FileListDirectory.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBox_FileListDirectory.Name = "TextBox_FileListDirectory"
        Me.TextBox_FileListDirectory.ReadOnly = True
        '
        'ListView_ProjectList
        '
        Me.ListView_ProjectList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Column_ProjectName, Me.Column_NumFiles, Me.Column_Date})
        Me.ListView_ProjectList.Dock = System.Windows.Forms.DockStyle.Top
        Me.ListView_ProjectList.FullRowSelect = True
        Me.ListView_ProjectList.MultiSelect = False
        Me.ListView_ProjectList.Name = "ListView_ProjectList"
        Me.ListView_ProjectList.Size = New System.Drawing.Size(300, 200)
        Me.ListView_ProjectList.View = System.Windows.Forms.View.Details
        '
        'Column_ProjectName
        '
        Me.Column_ProjectName.Text = "Folder Name"
        '
        'Column_NumFiles
        '
        Me.Column_NumFiles.Text = "Files"
        '
        'Column_Date
        '
        Me.Column_Date.Text = "Date"
        '
        'ListView_FileList
        '
        Me.ListView_FileList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FileListColumn_Name, Me.FileListColumn_Date, Me.FileListColumn_Range, Me.FileListColumn_Wavelength, Me.FileListColumn_PulseWidth, Me.FileListColumn_Pass})
        Me.ListView_FileList.ContextMenuStrip = Me.FileList_ContextMenuStrip
        Me.ListView_FileList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView_FileList.FullRowSelect = True
        Me.ListView_FileList.Name = "ListView_FileList"
        Me.ListView_FileList.View = System.Windows.Forms.View.Details
        '
        'FileListColumn_Name
        '
        Me.FileListColumn_Name.Text = "Name"
        '
        'FileListColumn_Date
        '
        Me.FileListColumn_Date.Text = "Date"
        '
        'FileListColumn_Range
        '
        Me.FileListColumn_Range.Text = "Range"
        '
        'FileListColumn_Wavelength
        '
        Me.FileListColumn_Wavelength.Text = "Wavelength"
        '
        'FileListColumn_PulseWidth
        '
        Me.FileListColumn_PulseWidth.Text = "Pulse Width"
        '
        'FileListColumn_Pass
        '
        Me.FileListColumn_Pass.Text = "Pass"
        '
        'FileList_ContextMenuStrip
        '
        Me.FileList_ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileList_ContextMenuStrip_Refresh, Me.FileList_ContextMenuStrip_LocateOnDisk, Me.ToolStripSeparator5, Me.SelectColumnsToolStripMenuItem})
        Me.FileList_ContextMenuStrip.Name = "FileList_ContextMenuStrip"
        '
        'FileList_ContextMenuStrip_Refresh
        '
        Me.FileList_ContextMenuStrip_Refresh.Name = "FileList_ContextMenuStrip_Refresh"
        Me.FileList_ContextMenuStrip_Refresh.Text = "Refresh"
        '
        'FileList_ContextMenuStrip_LocateOnDisk
        '
        Me.FileList_ContextMenuStrip_LocateOnDisk.Name = "FileList_ContextMenuStrip_LocateOnDisk"
        Me.FileList_ContextMenuStrip_LocateOnDisk.Text = "Locate on Disk"
        '
        'SelectColumnsToolStripMenuItem
        '
        Me.SelectColumnsToolStripMenuItem.Name = "SelectColumnsToolStripMenuItem"
        Me.SelectColumnsToolStripMenuItem.Text = "Select Columns"
        '
        'ContextMenuStrip_FileListDirectoryTextBox
        '
        Me.ContextMenuStrip_FileListDirectoryTextBox.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectDirectoryToolStripMenuItem, Me.OpenDirectoryInExplorerToolStripMenuItem})
        Me.ContextMenuStrip_FileListDirectoryTextBox.Name = "ContextMenuStrip_FileListDirectoryTextBox"
        '
        'SelectDirectoryToolStripMenuItem
        '
        Me.SelectDirectoryToolStripMenuItem.Name = "SelectDirectoryToolStripMenuItem"
        Me.SelectDirectoryToolStripMenuItem.Text = "Select Directory"
        '
        'OpenDirectoryInExplorerToolStripMenuItem
        '
        Me.OpenDirectoryInExplorerToolStripMenuItem.Name = "OpenDirectoryInExplorerToolStripMenuItem"
        Me.OpenDirectoryInExplorerToolStripMenuItem.Text = "Open Directory in Explorer"
        '
        'Panel_ProjectProperties
        '
        Me.Panel_ProjectProperties.Controls.Add(Me.TableLayoutPanel_ProjectNotes)
        Me.Panel_ProjectProperties.Controls.Add(Me.Label1)
        Me.Panel_ProjectProperties.Controls.Add(Me.TableLayoutPanel_ProjectThresholds)
        Me.Panel_ProjectProperties.Controls.Add(Me.Label_ProjectThresholds)
        Me.Panel_ProjectProperties.Controls.Add(Me.TableLayoutPanel_ProjectParameters)
        Me.Panel_ProjectProperties.Controls.Add(Me.Label_ProjectParameters)
        Me.Panel_ProjectProperties.Controls.Add(Me.Label_ProjectName)
        Me.Panel_ProjectProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_ProjectProperties.Name = "Panel_ProjectProperties"
        Me.Panel_ProjectProperties.Visible = False
        '
        'Label_ProjectName
        '
        Me.Label_ProjectName.AutoSize = True
        Me.Label_ProjectName.Location = New System.Drawing.Point(10, 10)
        Me.Label_ProjectName.Name = "Label_ProjectName"
        '
        'Label_ProjectParameters
        '
        Me.Label_ProjectParameters.AutoSize = True
        Me.Label_ProjectParameters.Location = New System.Drawing.Point(10, 35)
        Me.Label_ProjectParameters.Name = "Label_ProjectParameters"
        Me.Label_ProjectParameters.Text = "Parameters"
        '
        'TableLayoutPanel_ProjectParameters
        '
        Me.TableLayoutPanel_ProjectParameters.ColumnCount = 2
        Me.TableLayoutPanel_ProjectParameters.RowCount = 4
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectWavelengthStatic, 0, 0)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectWavelength, 1, 0)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectRangeStatic, 0, 1)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectRange, 1, 1)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectPulsewidthStatic, 0, 2)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectPulsewidth, 1, 2)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectAveragesStatic, 0, 3)
        Me.TableLayoutPanel_ProjectParameters.Controls.Add(Me.Label_ProjectAverages, 1, 3)
        Me.TableLayoutPanel_ProjectParameters.Location = New System.Drawing.Point(20, 55)
        Me.TableLayoutPanel_ProjectParameters.Name = "TableLayoutPanel_ProjectParameters"
        Me.TableLayoutPanel_ProjectParameters.Size = New System.Drawing.Size(262, 92)
        '
        'Label_ProjectWavelengthStatic
        '
        Me.Label_ProjectWavelengthStatic.AutoSize = True
        Me.Label_ProjectWavelengthStatic.Name = "Label_ProjectWavelengthStatic"
        Me.Label_ProjectWavelengthStatic.Text = "Wavelength:"
        '
        'Label_ProjectWavelength
        '
        Me.Label_ProjectWavelength.AutoSize = True
        Me.Label_ProjectWavelength.Name = "Label_ProjectWavelength"
        '
        'Label_ProjectRangeStatic
        '
        Me.Label_ProjectRangeStatic.AutoSize = True
        Me.Label_ProjectRangeStatic.Name = "Label_ProjectRangeStatic"
        Me.Label_ProjectRangeStatic.Text = "Range:"
        '
        'Label_ProjectRange
        '
        Me.Label_ProjectRange.AutoSize = True
        Me.Label_ProjectRange.Name = "Label_ProjectRange"
        '
        'Label_ProjectPulsewidthStatic
        '
        Me.Label_ProjectPulsewidthStatic.AutoSize = True
        Me.Label_ProjectPulsewidthStatic.Name = "Label_ProjectPulsewidthStatic"
        Me.Label_ProjectPulsewidthStatic.Text = "Pulse Width:"
        '
        'Label_ProjectPulsewidth
        '
        Me.Label_ProjectPulsewidth.AutoSize = True
        Me.Label_ProjectPulsewidth.Name = "Label_ProjectPulsewidth"
        '
        'Label_ProjectAveragesStatic
        '
        Me.Label_ProjectAveragesStatic.AutoSize = True
        Me.Label_ProjectAveragesStatic.Name = "Label_ProjectAveragesStatic"
        Me.Label_ProjectAveragesStatic.Text = "Averages:"
        '
        'Label_ProjectAverages
        '
        Me.Label_ProjectAverages.AutoSize = True
        Me.Label_ProjectAverages.Name = "Label_ProjectAverages"
        '
        'Label_ProjectThresholds
        '
        Me.Label_ProjectThresholds.AutoSize = True
        Me.Label_ProjectThresholds.Location = New System.Drawing.Point(10, 155)
        Me.Label_ProjectThresholds.Name = "Label_ProjectThresholds"
        Me.Label_ProjectThresholds.Text = "Thresholds"
        '
        'TableLayoutPanel_ProjectThresholds
        '
        Me.TableLayoutPanel_ProjectThresholds.ColumnCount = 2
        Me.TableLayoutPanel_ProjectThresholds.RowCount = 4
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectLossThreshStatic, 0, 0)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectEventLossThresh, 1, 0)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectEventLossReflectivityStatic, 0, 1)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectEventLossReflectivity, 1, 1)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectLinkLossThreshStatic, 0, 2)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectLinkLossThresh, 1, 2)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectSystemORLThreshStatic, 0, 3)
        Me.TableLayoutPanel_ProjectThresholds.Controls.Add(Me.Label_ProjectSystemOLRThresh, 1, 3)
        Me.TableLayoutPanel_ProjectThresholds.Location = New System.Drawing.Point(20, 175)
        Me.TableLayoutPanel_ProjectThresholds.Name = "TableLayoutPanel_ProjectThresholds"
        Me.TableLayoutPanel_ProjectThresholds.Size = New System.Drawing.Size(262, 92)
        '
        'Label_ProjectLossThreshStatic
        '
        Me.Label_ProjectLossThreshStatic.AutoSize = True
        Me.Label_ProjectLossThreshStatic.Name = "Label_ProjectLossThreshStatic"
        Me.Label_ProjectLossThreshStatic.Text = "Event Loss:"
        '
        'Label_ProjectEventLossThresh
        '
        Me.Label_ProjectEventLossThresh.AutoSize = True
        Me.Label_ProjectEventLossThresh.Name = "Label_ProjectEventLossThresh"
        '
        'Label_ProjectEventLossReflectivityStatic
        '
        Me.Label_ProjectEventLossReflectivityStatic.AutoSize = True
        Me.Label_ProjectEventLossReflectivityStatic.Name = "Label_ProjectEventLossReflectivityStatic"
        Me.Label_ProjectEventLossReflectivityStatic.Text = "Reflectivity:"
        '
        'Label_ProjectEventLossReflectivity
        '
        Me.Label_ProjectEventLossReflectivity.AutoSize = True
        Me.Label_ProjectEventLossReflectivity.Name = "Label_ProjectEventLossReflectivity"
        '
        'Label_ProjectLinkLossThreshStatic
        '
        Me.Label_ProjectLinkLossThreshStatic.AutoSize = True
        Me.Label_ProjectLinkLossThreshStatic.Name = "Label_ProjectLinkLossThreshStatic"
        Me.Label_ProjectLinkLossThreshStatic.Text = "Link Loss:"
        '
        'Label_ProjectLinkLossThresh
        '
        Me.Label_ProjectLinkLossThresh.AutoSize = True
        Me.Label_ProjectLinkLossThresh.Name = "Label_ProjectLinkLossThresh"
        '
        'Label_ProjectSystemORLThreshStatic
        '
        Me.Label_ProjectSystemORLThreshStatic.AutoSize = True
        Me.Label_ProjectSystemORLThreshStatic.Name = "Label_ProjectSystemORLThreshStatic"
        Me.Label_ProjectSystemORLThreshStatic.Text = "System ORL:"
        '
        'Label_ProjectSystemOLRThresh
        '
        Me.Label_ProjectSystemOLRThresh.AutoSize = True
        Me.Label_ProjectSystemOLRThresh.Name = "Label_ProjectSystemOLRThresh"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 275)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Notes"
        '
        'TableLayoutPanel_ProjectNotes
        '
        Me.TableLayoutPanel_ProjectNotes.ColumnCount = 2
        Me.TableLayoutPanel_ProjectNotes.RowCount = 5
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectCustomerStatic, 0, 0)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectCustomer, 1, 0)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectOperatorStatic, 0, 1)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectOperator, 1, 1)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectDateStatic, 0, 2)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectDate, 1, 2)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectFromStatic, 0, 3)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectFrom, 1, 3)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectToStatic, 0, 4)
        Me.TableLayoutPanel_ProjectNotes.Controls.Add(Me.Label_ProjectTo, 1, 4)
        Me.TableLayoutPanel_ProjectNotes.Location = New System.Drawing.Point(20, 295)
        Me.TableLayoutPanel_ProjectNotes.Name = "TableLayoutPanel_ProjectNotes"
        Me.TableLayoutPanel_ProjectNotes.Size = New System.Drawing.Size(262, 115)
        '
        'Label_ProjectCustomerStatic
        '
        Me.Label_ProjectCustomerStatic.AutoSize = True
        Me.Label_ProjectCustomerStatic.Name = "Label_ProjectCustomerStatic"
        Me.Label_ProjectCustomerStatic.Text = "Customer:"
        '
        'Label_ProjectCustomer
        '
        Me.Label_ProjectCustomer.AutoSize = True
        Me.Label_ProjectCustomer.Name = "Label_ProjectCustomer"
        '
        'Label_ProjectOperatorStatic
        '
        Me.Label_ProjectOperatorStatic.AutoSize = True
        Me.Label_ProjectOperatorStatic.Name = "Label_ProjectOperatorStatic"
        Me.Label_ProjectOperatorStatic.Text = "Operator:"
        '
        'Label_ProjectOperator
        '
        Me.Label_ProjectOperator.AutoSize = True
        Me.Label_ProjectOperator.Name = "Label_ProjectOperator"
        '
        'Label_ProjectDateStatic
        '
        Me.Label_ProjectDateStatic.AutoSize = True
        Me.Label_ProjectDateStatic.Name = "Label_ProjectDateStatic"
        Me.Label_ProjectDateStatic.Text = "Date:"
        '
        'Label_ProjectDate
        '
        Me.Label_ProjectDate.AutoSize = True
        Me.Label_ProjectDate.Name = "Label_ProjectDate"
        '
        'Label_ProjectFromStatic
        '
        Me.Label_ProjectFromStatic.AutoSize = True
        Me.Label_ProjectFromStatic.Name = "Label_ProjectFromStatic"
        Me.Label_ProjectFromStatic.Text = "From:"
        '
        'Label_ProjectFrom
        '
        Me.Label_ProjectFrom.AutoSize = True
        Me.Label_ProjectFrom.Name = "Label_ProjectFrom"
        '
        'Label_ProjectToStatic
        '
        Me.Label_ProjectToStatic.AutoSize = True
        Me.Label_ProjectToStatic.Name = "Label_ProjectToStatic"
        Me.Label_ProjectToStatic.Text = "To:"
        '
        'Label_ProjectTo
        '
        Me.Label_ProjectTo.AutoSize = True
        Me.Label_ProjectTo.Name = "Label_ProjectTo"
        '
        'Tab_Control
        '
        Me.Tab_Control.Controls.Add(Me.OTDR_Tab_Page)
        Me.Tab_Control.Controls.Add(Me.OSA_Tab_Page)
        Me.Tab_Control.Controls.Add(Me.TLS_Tab_Page)
        Me.Tab_Control.Controls.Add(Me.LTS_Tab_Page)
        Me.Tab_Control.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tab_Control.Name = "Tab_Control"
        Me.Tab_Control.SelectedIndex = 0
        Me.Tab_Control.Size = New System.Drawing.Size(950, 712)
        '
        'OTDR_Tab_Page
        '
        Me.OTDR_Tab_Page.Controls.Add(Me.SplitContainer3)
        Me.OTDR_Tab_Page.Name = "OTDR_Tab_Page"
        Me.OTDR_Tab_Page.Size = New System.Drawing.Size(942, 686)
        Me.OTDR_Tab_Page.Text = "OTDR"
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer3.IsSplitterFixed = True
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer3.Size = New System.Drawing.Size(942, 686)
        Me.SplitContainer3.SplitterDistance = 25
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.Button_ZoomScrollbarControl)
        Me.SplitContainer3.Panel1.Controls.Add(Me.Label_CursorA)
        Me.SplitContainer3.Panel1.Controls.Add(Me.Label_CursorB)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.SplitContainer2)
        '
        'Label_CursorA
        '
        Me.Label_CursorA.AutoSize = True
        Me.Label_CursorA.Location = New System.Drawing.Point(200, 5)
        Me.Label_CursorA.Name = "Label_CursorA"
        '
        'Label_CursorB
        '
        Me.Label_CursorB.AutoSize = True
        Me.Label_CursorB.Location = New System.Drawing.Point(600, 5)
        Me.Label_CursorB.Name = "Label_CursorB"
        '
        'Button_ZoomScrollbarControl
        '
        Me.Button_ZoomScrollbarControl.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button_ZoomScrollbarControl.Name = "Button_ZoomScrollbarControl"
        Me.Button_ZoomScrollbarControl.Size = New System.Drawing.Size(90, 25)
        Me.Button_ZoomScrollbarControl.Text = "Zoom: X/Y"
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer2.Size = New System.Drawing.Size(942, 657)
        Me.SplitContainer2.SplitterDistance = 400
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel_OTDRGraph)
        Me.SplitContainer2.Panel1.Controls.Add(Me.VScrollBar1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.HScrollBar1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TabControl2)
        '
        'Panel_OTDRGraph
        '
        Me.Panel_OTDRGraph.Controls.Add(Me.OTDR_Map)
        Me.Panel_OTDRGraph.Controls.Add(Me.OTDR_Preview)
        Me.Panel_OTDRGraph.Controls.Add(Me.OTDR_Graph)
        Me.Panel_OTDRGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_OTDRGraph.Name = "Panel_OTDRGraph"
        '
        'OTDR_Graph
        '
        Me.OTDR_Graph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OTDR_Graph.Name = "OTDR_Graph"
        '
        'OTDR_Map
        '
        Me.OTDR_Map.Name = "OTDR_Map"
        '
        'OTDR_Preview
        '
        Me.OTDR_Preview.Name = "OTDR_Preview"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.Maximum = 160
        Me.VScrollBar1.Minimum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Value = 10
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HScrollBar1.Name = "HScrollBar1"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.Tab_Identification)
        Me.TabControl2.Controls.Add(Me.Tab_Summary)
        Me.TabControl2.Controls.Add(Me.Tab_Thresholds)
        Me.TabControl2.Controls.Add(Me.Tab_EventTable)
        Me.TabControl2.Controls.Add(Me.Tab_Schematic)
        Me.TabControl2.Controls.Add(Me.Tab_Measurements)
        Me.TabControl2.Controls.Add(Me.Tab_Scope)
        Me.TabControl2.Controls.Add(Me.Tab_LTS)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'Tab_Identification
        '
        Me.Tab_Identification.Name = "Tab_Identification"
        Me.Tab_Identification.Text = "Identification"
        '
        'Tab_Summary
        '
        Me.Tab_Summary.Name = "Tab_Summary"
        Me.Tab_Summary.Text = "Summary"
        '
        'Tab_Thresholds
        '
        Me.Tab_Thresholds.Name = "Tab_Thresholds"
        Me.Tab_Thresholds.Text = "Thresholds"
        '
        'Tab_EventTable
        '
        Me.Tab_EventTable.Controls.Add(Me.ListView_EventList)
        Me.Tab_EventTable.Controls.Add(Me.Button_AddEvent)
        Me.Tab_EventTable.Controls.Add(Me.Button_RemoveEvent)
        Me.Tab_EventTable.Controls.Add(Me.Button_SetEventAsEOF)
        Me.Tab_EventTable.Controls.Add(Me.Button_EventSetLaunch)
        Me.Tab_EventTable.Controls.Add(Me.Button_EventSetReceive)
        Me.Tab_EventTable.Name = "Tab_EventTable"
        Me.Tab_EventTable.Padding = New System.Windows.Forms.Padding(0, 32, 0, 0)
        Me.Tab_EventTable.Text = "Event Table"
        '
        'LinkList
        '
        Me.LinkList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnNumber, Me.ColumnPF, Me.ColumnDistance, Me.ColumnSplice, Me.Column2pt, Me.ColumnDBperKM, Me.ColumnType})
        Me.LinkList.Name = "LinkList"
        Me.LinkList.View = System.Windows.Forms.View.Details
        '
        'ListView_EventList
        '
        Me.ListView_EventList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader_EventID, Me.ColumnHeader_PassFaill, Me.ColumnHeader_Distance, Me.ColumnHeader_EventLoss, Me.ColumnHeader_CumulativeLoss, Me.ColumnHeader_dBPerDist, Me.ColumnHeader_Reflectance, Me.ColumnHeader_Type})
        Me.ListView_EventList.ContextMenuStrip = Me.EventContextMenu
        Me.ListView_EventList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView_EventList.FullRowSelect = True
        Me.ListView_EventList.HideSelection = False
        Me.ListView_EventList.MultiSelect = False
        Me.ListView_EventList.Name = "ListView_EventList"
        Me.ListView_EventList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader_EventID
        '
        Me.ColumnHeader_EventID.Text = "Event"
        '
        'ColumnHeader_PassFaill
        '
        Me.ColumnHeader_PassFaill.Text = "Pass / Fail"
        '
        'ColumnHeader_Distance
        '
        Me.ColumnHeader_Distance.Text = "Distance"
        '
        'ColumnHeader_EventLoss
        '
        Me.ColumnHeader_EventLoss.Text = "Event Loss"
        '
        'ColumnHeader_CumulativeLoss
        '
        Me.ColumnHeader_CumulativeLoss.Text = "Cumulative Loss"
        '
        'ColumnHeader_dBPerDist
        '
        Me.ColumnHeader_dBPerDist.Text = "Attenuation"
        '
        'ColumnHeader_Reflectance
        '
        Me.ColumnHeader_Reflectance.Text = "Reflectance"
        '
        'ColumnHeader_Type
        '
        Me.ColumnHeader_Type.Text = "Type"
        '
        'Button_AddEvent
        '
        Me.Button_AddEvent.Location = New System.Drawing.Point(3, 4)
        Me.Button_AddEvent.Name = "Button_AddEvent"
        Me.Button_AddEvent.Size = New System.Drawing.Size(130, 24)
        Me.Button_AddEvent.Text = "Add Event"
        '
        'Button_RemoveEvent
        '
        Me.Button_RemoveEvent.Location = New System.Drawing.Point(139, 4)
        Me.Button_RemoveEvent.Name = "Button_RemoveEvent"
        Me.Button_RemoveEvent.Size = New System.Drawing.Size(130, 24)
        Me.Button_RemoveEvent.Text = "Remove Event"
        '
        'Button_SetEventAsEOF
        '
        Me.Button_SetEventAsEOF.Location = New System.Drawing.Point(275, 4)
        Me.Button_SetEventAsEOF.Name = "Button_SetEventAsEOF"
        Me.Button_SetEventAsEOF.Size = New System.Drawing.Size(130, 24)
        Me.Button_SetEventAsEOF.Text = "Set as End"
        '
        'Button_EventSetLaunch
        '
        Me.Button_EventSetLaunch.Location = New System.Drawing.Point(411, 4)
        Me.Button_EventSetLaunch.Name = "Button_EventSetLaunch"
        Me.Button_EventSetLaunch.Size = New System.Drawing.Size(130, 24)
        Me.Button_EventSetLaunch.Text = "Set as Launch Fiber"
        '
        'Button_EventSetReceive
        '
        Me.Button_EventSetReceive.Location = New System.Drawing.Point(547, 4)
        Me.Button_EventSetReceive.Name = "Button_EventSetReceive"
        Me.Button_EventSetReceive.Size = New System.Drawing.Size(130, 24)
        Me.Button_EventSetReceive.Text = "Set as Receive Fiber"
        '
        'EventContextMenu
        '
        Me.EventContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddEvent_ToolStripMenuItem, Me.Event_ToolStripSeparator1, Me.ThisEvent_ToolStripMenuItem, Me.ThisSpan_ToolStripMenuItem, Me.Event_ToolStripSeparator2, Me.RefreshAnalysis_ToolStripMenuItem})
        Me.EventContextMenu.Name = "EventContextMenu"
        '
        'AddEvent_ToolStripMenuItem
        '
        Me.AddEvent_ToolStripMenuItem.Name = "AddEvent_ToolStripMenuItem"
        Me.AddEvent_ToolStripMenuItem.Text = "Add Event"
        '
        'ThisEvent_ToolStripMenuItem
        '
        Me.ThisEvent_ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveEvent_ToolStripMenuItem, Me.SetEndEvent_ToolStripMenuItem, Me.RecalculateEventLoss_ToolStripMenuItem})
        Me.ThisEvent_ToolStripMenuItem.Name = "ThisEvent_ToolStripMenuItem"
        Me.ThisEvent_ToolStripMenuItem.Text = "This Event"
        '
        'RemoveEvent_ToolStripMenuItem
        '
        Me.RemoveEvent_ToolStripMenuItem.Name = "RemoveEvent_ToolStripMenuItem"
        Me.RemoveEvent_ToolStripMenuItem.Text = "Remove Event"
        '
        'SetEndEvent_ToolStripMenuItem
        '
        Me.SetEndEvent_ToolStripMenuItem.Name = "SetEndEvent_ToolStripMenuItem"
        Me.SetEndEvent_ToolStripMenuItem.Text = "Set as End"
        '
        'RecalculateEventLoss_ToolStripMenuItem
        '
        Me.RecalculateEventLoss_ToolStripMenuItem.Name = "RecalculateEventLoss_ToolStripMenuItem"
        Me.RecalculateEventLoss_ToolStripMenuItem.Text = "Recalculate Event Loss"
        '
        'ThisSpan_ToolStripMenuItem
        '
        Me.ThisSpan_ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetLaunch_ToolStripMenuItem, Me.SetReceive_ToolStripMenuItem})
        Me.ThisSpan_ToolStripMenuItem.Name = "ThisSpan_ToolStripMenuItem"
        Me.ThisSpan_ToolStripMenuItem.Text = "This Span"
        '
        'SetLaunch_ToolStripMenuItem
        '
        Me.SetLaunch_ToolStripMenuItem.Name = "SetLaunch_ToolStripMenuItem"
        Me.SetLaunch_ToolStripMenuItem.Text = "Set as Launch Fiber"
        '
        'SetReceive_ToolStripMenuItem
        '
        Me.SetReceive_ToolStripMenuItem.Name = "SetReceive_ToolStripMenuItem"
        Me.SetReceive_ToolStripMenuItem.Text = "Set as Receive Fiber"
        '
        'RefreshAnalysis_ToolStripMenuItem
        '
        Me.RefreshAnalysis_ToolStripMenuItem.Name = "RefreshAnalysis_ToolStripMenuItem"
        Me.RefreshAnalysis_ToolStripMenuItem.Text = "Refresh Analysis"
        '
        'Tab_Schematic
        '
        Me.Tab_Schematic.Controls.Add(Me.PictureBox_Schematic)
        Me.Tab_Schematic.Name = "Tab_Schematic"
        Me.Tab_Schematic.Text = "Schematic"
        '
        'PictureBox_Schematic
        '
        Me.PictureBox_Schematic.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Schematic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox_Schematic.Name = "PictureBox_Schematic"
        '
        'Tab_Measurements
        '
        Me.Tab_Measurements.Name = "Tab_Measurements"
        Me.Tab_Measurements.Text = "Measurements"
        '
        'Tab_Scope
        '
        Me.Tab_Scope.Controls.Add(Me.Label3)
        Me.Tab_Scope.Controls.Add(Me.PictureBox_Scope)
        Me.Tab_Scope.Controls.Add(Me.PictureBox_Scope2)
        Me.Tab_Scope.Controls.Add(Me.Label_ScopeImage1Filename)
        Me.Tab_Scope.Controls.Add(Me.Label_ScopeImage2Filename)
        Me.Tab_Scope.Name = "Tab_Scope"
        Me.Tab_Scope.Text = "Scope"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Left click a picture to load a scope image (.bmp), right click to clear it."
        '
        'PictureBox_Scope
        '
        Me.PictureBox_Scope.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox_Scope.Location = New System.Drawing.Point(20, 55)
        Me.PictureBox_Scope.Name = "PictureBox_Scope"
        Me.PictureBox_Scope.Size = New System.Drawing.Size(200, 180)
        '
        'PictureBox_Scope2
        '
        Me.PictureBox_Scope2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox_Scope2.Location = New System.Drawing.Point(245, 55)
        Me.PictureBox_Scope2.Name = "PictureBox_Scope2"
        Me.PictureBox_Scope2.Size = New System.Drawing.Size(200, 180)
        '
        'Label_ScopeImage1Filename
        '
        Me.Label_ScopeImage1Filename.AutoSize = True
        Me.Label_ScopeImage1Filename.Location = New System.Drawing.Point(20, 35)
        Me.Label_ScopeImage1Filename.Name = "Label_ScopeImage1Filename"
        '
        'Label_ScopeImage2Filename
        '
        Me.Label_ScopeImage2Filename.AutoSize = True
        Me.Label_ScopeImage2Filename.Location = New System.Drawing.Point(245, 35)
        Me.Label_ScopeImage2Filename.Name = "Label_ScopeImage2Filename"
        '
        'Tab_LTS
        '
        Me.Tab_LTS.Controls.Add(Me.DataGridView_LTS)
        Me.Tab_LTS.Controls.Add(Me.Button_LTS_Measurement_Link)
        Me.Tab_LTS.Name = "Tab_LTS"
        Me.Tab_LTS.Padding = New System.Windows.Forms.Padding(0, 32, 0, 0)
        Me.Tab_LTS.Text = "LTS"
        '
        'Button_LTS_Measurement_Link
        '
        Me.Button_LTS_Measurement_Link.Location = New System.Drawing.Point(3, 4)
        Me.Button_LTS_Measurement_Link.Name = "Button_LTS_Measurement_Link"
        Me.Button_LTS_Measurement_Link.Size = New System.Drawing.Size(200, 24)
        Me.Button_LTS_Measurement_Link.Text = "Link Power Meter File..."
        '
        'DataGridView_LTS
        '
        Me.DataGridView_LTS.AllowUserToAddRows = False
        Me.DataGridView_LTS.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column_Wavelength, Me.Column_Absolute, Me.Column_Relative, Me.Column_Reference})
        Me.DataGridView_LTS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_LTS.Name = "DataGridView_LTS"
        Me.DataGridView_LTS.ReadOnly = True
        '
        'Column_Wavelength
        '
        Me.Column_Wavelength.HeaderText = "Wavelength"
        Me.Column_Wavelength.Name = "Column_Wavelength"
        '
        'Column_Absolute
        '
        Me.Column_Absolute.HeaderText = "Absolute"
        Me.Column_Absolute.Name = "Column_Absolute"
        '
        'Column_Relative
        '
        Me.Column_Relative.HeaderText = "Relative"
        Me.Column_Relative.Name = "Column_Relative"
        '
        'Column_Reference
        '
        Me.Column_Reference.HeaderText = "Reference"
        Me.Column_Reference.Name = "Column_Reference"
        '
        'OSA_Tab_Page
        '
        Me.OSA_Tab_Page.Controls.Add(Me.SplitContainer5)
        Me.OSA_Tab_Page.Name = "OSA_Tab_Page"
        Me.OSA_Tab_Page.Size = New System.Drawing.Size(942, 686)
        Me.OSA_Tab_Page.Text = "OSA"
        '
        'SplitContainer5
        '
        Me.SplitContainer5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer5.Name = "SplitContainer5"
        Me.SplitContainer5.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer5.Size = New System.Drawing.Size(942, 686)
        Me.SplitContainer5.SplitterDistance = 450
        '
        'SplitContainer5.Panel1
        '
        Me.SplitContainer5.Panel1.Controls.Add(Me.StatsCollapseButton)
        Me.SplitContainer5.Panel1.Controls.Add(Me.StatsExpanded)
        Me.SplitContainer5.Panel1.Controls.Add(Me.OSA_Graph)
        '
        'SplitContainer5.Panel2
        '
        Me.SplitContainer5.Panel2.Controls.Add(Me.SplitContainer6)
        '
        'OSA_Graph
        '
        Me.OSA_Graph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OSA_Graph.Name = "OSA_Graph"
        '
        'StatsExpanded
        '
        Me.StatsExpanded.AllowUserToAddRows = False
        Me.StatsExpanded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatsExpanded.Name = "StatsExpanded"
        Me.StatsExpanded.ReadOnly = True
        Me.StatsExpanded.Visible = False
        '
        'StatsCollapseButton
        '
        Me.StatsCollapseButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StatsCollapseButton.Location = New System.Drawing.Point(990, 3)
        Me.StatsCollapseButton.Name = "StatsCollapseButton"
        Me.StatsCollapseButton.Size = New System.Drawing.Size(16, 16)
        Me.StatsCollapseButton.Visible = False
        '
        'SplitContainer6
        '
        Me.SplitContainer6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer6.Name = "SplitContainer6"
        Me.SplitContainer6.Size = New System.Drawing.Size(942, 232)
        Me.SplitContainer6.SplitterDistance = 250
        '
        'SplitContainer6.Panel1
        '
        Me.SplitContainer6.Panel1.Controls.Add(Me.TabControl1)
        '
        'SplitContainer6.Panel2
        '
        Me.SplitContainer6.Panel2.Controls.Add(Me.Table)
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Cursors"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.StatsExpandButton)
        Me.TabPage2.Controls.Add(Me.Stats)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Stats"
        '
        'Stats
        '
        Me.Stats.AllowUserToAddRows = False
        Me.Stats.ColumnHeadersVisible = False
        Me.Stats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Stats.Name = "Stats"
        Me.Stats.ReadOnly = True
        Me.Stats.RowHeadersVisible = False
        '
        'StatsExpandButton
        '
        Me.StatsExpandButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StatsExpandButton.Name = "StatsExpandButton"
        Me.StatsExpandButton.Size = New System.Drawing.Size(16, 16)
        '
        'Table
        '
        Me.Table.AllowUserToAddRows = False
        Me.Table.ColumnHeadersVisible = False
        Me.Table.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Table.Name = "Table"
        Me.Table.ReadOnly = True
        Me.Table.RowHeadersVisible = False
        '
        'TLS_Tab_Page
        '
        Me.TLS_Tab_Page.Controls.Add(Me.SplitContainer10)
        Me.TLS_Tab_Page.Name = "TLS_Tab_Page"
        Me.TLS_Tab_Page.Size = New System.Drawing.Size(942, 686)
        Me.TLS_Tab_Page.Text = "TLS"
        '
        'SplitContainer10
        '
        Me.SplitContainer10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer10.Name = "SplitContainer10"
        Me.SplitContainer10.Size = New System.Drawing.Size(942, 686)
        Me.SplitContainer10.SplitterDistance = 470
        '
        'SplitContainer10.Panel1
        '
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_SelectCommand_Label)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Command_ComboBox)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter1_Label)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter1_TextBox)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter2_Label)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter2_TextBox)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter3_Label)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter3_TextBox)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter4_Label)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_Parameter4_TextBox)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_AddToScript_Button)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_AddToSub1_Button)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_AddToSub2_Button)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_AddToSub3_Button)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_History_Label)
        Me.SplitContainer10.Panel1.Controls.Add(Me.TLS_CommandHistory_ListBox)
        '
        'SplitContainer10.Panel2
        '
        Me.SplitContainer10.Panel2.Controls.Add(Me.TLS_Script_Label)
        Me.SplitContainer10.Panel2.Controls.Add(Me.TLS_Script_TextBox)
        Me.SplitContainer10.Panel2.Controls.Add(Me.TLS_Sub1_TextBox)
        Me.SplitContainer10.Panel2.Controls.Add(Me.TLS_Sub2_TextBox)
        Me.SplitContainer10.Panel2.Controls.Add(Me.TLS_Sub3_TextBox)
        Me.SplitContainer10.Panel2.Controls.Add(Me.TLS_RunScript_Button)
        '
        'TLS_SelectCommand_Label
        '
        Me.TLS_SelectCommand_Label.AutoSize = True
        Me.TLS_SelectCommand_Label.Location = New System.Drawing.Point(10, 10)
        Me.TLS_SelectCommand_Label.Name = "TLS_SelectCommand_Label"
        Me.TLS_SelectCommand_Label.Text = "Select Command"
        '
        'TLS_Command_ComboBox
        '
        Me.TLS_Command_ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TLS_Command_ComboBox.Location = New System.Drawing.Point(10, 28)
        Me.TLS_Command_ComboBox.Name = "TLS_Command_ComboBox"
        '
        'TLS_Parameter1_Label
        '
        Me.TLS_Parameter1_Label.AutoSize = True
        Me.TLS_Parameter1_Label.Location = New System.Drawing.Point(10, 60)
        Me.TLS_Parameter1_Label.Name = "TLS_Parameter1_Label"
        Me.TLS_Parameter1_Label.Text = "Parameter 1: N/A"
        '
        'TLS_Parameter1_TextBox
        '
        Me.TLS_Parameter1_TextBox.Location = New System.Drawing.Point(10, 78)
        Me.TLS_Parameter1_TextBox.Name = "TLS_Parameter1_TextBox"
        '
        'TLS_Parameter2_Label
        '
        Me.TLS_Parameter2_Label.AutoSize = True
        Me.TLS_Parameter2_Label.Location = New System.Drawing.Point(10, 106)
        Me.TLS_Parameter2_Label.Name = "TLS_Parameter2_Label"
        Me.TLS_Parameter2_Label.Text = "Parameter 2: N/A"
        '
        'TLS_Parameter2_TextBox
        '
        Me.TLS_Parameter2_TextBox.Location = New System.Drawing.Point(10, 124)
        Me.TLS_Parameter2_TextBox.Name = "TLS_Parameter2_TextBox"
        '
        'TLS_Parameter3_Label
        '
        Me.TLS_Parameter3_Label.AutoSize = True
        Me.TLS_Parameter3_Label.Location = New System.Drawing.Point(10, 152)
        Me.TLS_Parameter3_Label.Name = "TLS_Parameter3_Label"
        Me.TLS_Parameter3_Label.Text = "Parameter 3: N/A"
        '
        'TLS_Parameter3_TextBox
        '
        Me.TLS_Parameter3_TextBox.Location = New System.Drawing.Point(10, 170)
        Me.TLS_Parameter3_TextBox.Name = "TLS_Parameter3_TextBox"
        '
        'TLS_Parameter4_Label
        '
        Me.TLS_Parameter4_Label.AutoSize = True
        Me.TLS_Parameter4_Label.Location = New System.Drawing.Point(10, 198)
        Me.TLS_Parameter4_Label.Name = "TLS_Parameter4_Label"
        Me.TLS_Parameter4_Label.Text = "Parameter 4: N/A"
        '
        'TLS_Parameter4_TextBox
        '
        Me.TLS_Parameter4_TextBox.Location = New System.Drawing.Point(10, 216)
        Me.TLS_Parameter4_TextBox.Name = "TLS_Parameter4_TextBox"
        '
        'TLS_AddToScript_Button
        '
        Me.TLS_AddToScript_Button.Location = New System.Drawing.Point(10, 250)
        Me.TLS_AddToScript_Button.Name = "TLS_AddToScript_Button"
        Me.TLS_AddToScript_Button.Text = "Add to Script"
        '
        'TLS_AddToSub1_Button
        '
        Me.TLS_AddToSub1_Button.Location = New System.Drawing.Point(10, 280)
        Me.TLS_AddToSub1_Button.Name = "TLS_AddToSub1_Button"
        Me.TLS_AddToSub1_Button.Text = "Add to Sub 1"
        '
        'TLS_AddToSub2_Button
        '
        Me.TLS_AddToSub2_Button.Location = New System.Drawing.Point(160, 280)
        Me.TLS_AddToSub2_Button.Name = "TLS_AddToSub2_Button"
        Me.TLS_AddToSub2_Button.Text = "Add to Sub 2"
        '
        'TLS_AddToSub3_Button
        '
        Me.TLS_AddToSub3_Button.Location = New System.Drawing.Point(310, 280)
        Me.TLS_AddToSub3_Button.Name = "TLS_AddToSub3_Button"
        Me.TLS_AddToSub3_Button.Text = "Add to Sub 3"
        '
        'TLS_History_Label
        '
        Me.TLS_History_Label.AutoSize = True
        Me.TLS_History_Label.Location = New System.Drawing.Point(10, 315)
        Me.TLS_History_Label.Name = "TLS_History_Label"
        Me.TLS_History_Label.Text = "Command History"
        '
        'TLS_CommandHistory_ListBox
        '
        Me.TLS_CommandHistory_ListBox.Location = New System.Drawing.Point(10, 333)
        Me.TLS_CommandHistory_ListBox.Name = "TLS_CommandHistory_ListBox"
        Me.TLS_CommandHistory_ListBox.Size = New System.Drawing.Size(450, 200)
        '
        'TLS_Script_Label
        '
        Me.TLS_Script_Label.AutoSize = True
        Me.TLS_Script_Label.Location = New System.Drawing.Point(10, 10)
        Me.TLS_Script_Label.Name = "TLS_Script_Label"
        Me.TLS_Script_Label.Text = "Script / Sub 1 / Sub 2 / Sub 3"
        '
        'TLS_Script_TextBox
        '
        Me.TLS_Script_TextBox.Location = New System.Drawing.Point(10, 28)
        Me.TLS_Script_TextBox.Multiline = True
        Me.TLS_Script_TextBox.Name = "TLS_Script_TextBox"
        Me.TLS_Script_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TLS_Script_TextBox.Size = New System.Drawing.Size(440, 200)
        '
        'TLS_Sub1_TextBox
        '
        Me.TLS_Sub1_TextBox.Location = New System.Drawing.Point(10, 238)
        Me.TLS_Sub1_TextBox.Multiline = True
        Me.TLS_Sub1_TextBox.Name = "TLS_Sub1_TextBox"
        Me.TLS_Sub1_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TLS_Sub1_TextBox.Size = New System.Drawing.Size(140, 200)
        '
        'TLS_Sub2_TextBox
        '
        Me.TLS_Sub2_TextBox.Location = New System.Drawing.Point(160, 238)
        Me.TLS_Sub2_TextBox.Multiline = True
        Me.TLS_Sub2_TextBox.Name = "TLS_Sub2_TextBox"
        Me.TLS_Sub2_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TLS_Sub2_TextBox.Size = New System.Drawing.Size(140, 200)
        '
        'TLS_Sub3_TextBox
        '
        Me.TLS_Sub3_TextBox.Location = New System.Drawing.Point(310, 238)
        Me.TLS_Sub3_TextBox.Multiline = True
        Me.TLS_Sub3_TextBox.Name = "TLS_Sub3_TextBox"
        Me.TLS_Sub3_TextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TLS_Sub3_TextBox.Size = New System.Drawing.Size(140, 200)
        '
        'TLS_RunScript_Button
        '
        Me.TLS_RunScript_Button.Location = New System.Drawing.Point(10, 448)
        Me.TLS_RunScript_Button.Name = "TLS_RunScript_Button"
        Me.TLS_RunScript_Button.Size = New System.Drawing.Size(140, 24)
        Me.TLS_RunScript_Button.Text = "Run Script"
        '
        'LTS_Tab_Page
        '
        Me.LTS_Tab_Page.Controls.Add(Me.GroupBox_LTS_File)
        Me.LTS_Tab_Page.Controls.Add(Me.DataGridView1)
        Me.LTS_Tab_Page.Controls.Add(Me.GroupBox_LTS_Images)
        Me.LTS_Tab_Page.Controls.Add(Me.GroupBox_LTS_Header)
        Me.LTS_Tab_Page.Name = "LTS_Tab_Page"
        Me.LTS_Tab_Page.Size = New System.Drawing.Size(942, 686)
        Me.LTS_Tab_Page.Text = "LTS"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.c850, Me.c1300, Me.c1310, Me.c1490, Me.c1550, Me.c1625, Me.cComments})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(562, 300)
        '
        'c850
        '
        Me.c850.HeaderText = "850nm"
        Me.c850.Name = "c850"
        '
        'c1300
        '
        Me.c1300.HeaderText = "1300nm"
        Me.c1300.Name = "c1300"
        '
        'c1310
        '
        Me.c1310.HeaderText = "1310nm"
        Me.c1310.Name = "c1310"
        '
        'c1490
        '
        Me.c1490.HeaderText = "1490nm"
        Me.c1490.Name = "c1490"
        '
        'c1550
        '
        Me.c1550.HeaderText = "1550nm"
        Me.c1550.Name = "c1550"
        '
        'c1625
        '
        Me.c1625.HeaderText = "1625nm"
        Me.c1625.Name = "c1625"
        '
        'cComments
        '
        Me.cComments.HeaderText = "Comments"
        Me.cComments.Name = "cComments"
        '
        'LTSContextMenuStrip
        '
        Me.LTSContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LTS_CM_AssociateWithTrace, Me.LTS_CM_AssociateWithFile, Me.LTS_CM_Cancel})
        Me.LTSContextMenuStrip.Name = "LTSContextMenuStrip"
        '
        'LTS_CM_AssociateWithTrace
        '
        Me.LTS_CM_AssociateWithTrace.Name = "LTS_CM_AssociateWithTrace"
        Me.LTS_CM_AssociateWithTrace.Text = "Associate With Primary Trace"
        '
        'LTS_CM_AssociateWithFile
        '
        Me.LTS_CM_AssociateWithFile.Name = "LTS_CM_AssociateWithFile"
        Me.LTS_CM_AssociateWithFile.Text = "Associate With File"
        '
        'LTS_CM_Cancel
        '
        Me.LTS_CM_Cancel.Name = "LTS_CM_Cancel"
        Me.LTS_CM_Cancel.Text = "Cancel"
        '
        'GroupBox_LTS_File
        '
        Me.GroupBox_LTS_File.Controls.Add(Me.LTS_DataGridView)
        Me.GroupBox_LTS_File.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox_LTS_File.Name = "GroupBox_LTS_File"
        Me.GroupBox_LTS_File.Text = "File - [None]:"
        '
        'LTS_DataGridView
        '
        Me.LTS_DataGridView.AllowUserToAddRows = False
        Me.LTS_DataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.PassFail, Me.Loss, Me.Budget, Me.Margin})
        Me.LTS_DataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LTS_DataGridView.Name = "LTS_DataGridView"
        Me.LTS_DataGridView.ReadOnly = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Wavelength"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Absolute"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "Relative"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Reference"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'PassFail
        '
        Me.PassFail.HeaderText = "Pass/Fail"
        Me.PassFail.Name = "PassFail"
        '
        'Loss
        '
        Me.Loss.HeaderText = "Loss"
        Me.Loss.Name = "Loss"
        '
        'Budget
        '
        Me.Budget.HeaderText = "Budget"
        Me.Budget.Name = "Budget"
        '
        'Margin
        '
        Me.Margin.HeaderText = "Margin"
        Me.Margin.Name = "Margin"
        '
        'GroupBox_LTS_Header
        '
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label4)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_Date)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label7)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_Customer)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label6)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_Company)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label8)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_Operator)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label5)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_FiberID)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label9)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_CableID)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label13)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_FiberType)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label14)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_CableType)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label11)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_LocationFrom)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label12)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_LocationTo)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Label10)
        Me.GroupBox_LTS_Header.Controls.Add(Me.TextBox_LTS_Notes)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Button_LTS_ApplyHeaderToFile)
        Me.GroupBox_LTS_Header.Controls.Add(Me.Button_LTS_ApplyHeaderToAllFiles)
        Me.GroupBox_LTS_Header.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupBox_LTS_Header.Name = "GroupBox_LTS_Header"
        Me.GroupBox_LTS_Header.Size = New System.Drawing.Size(380, 686)
        Me.GroupBox_LTS_Header.Text = "Header"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Date"
        '
        'TextBox_LTS_Date
        '
        Me.TextBox_LTS_Date.Location = New System.Drawing.Point(110, 22)
        Me.TextBox_LTS_Date.Name = "TextBox_LTS_Date"
        Me.TextBox_LTS_Date.Size = New System.Drawing.Size(255, 20)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 51)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Customer"
        '
        'TextBox_LTS_Customer
        '
        Me.TextBox_LTS_Customer.Location = New System.Drawing.Point(110, 48)
        Me.TextBox_LTS_Customer.Name = "TextBox_LTS_Customer"
        Me.TextBox_LTS_Customer.Size = New System.Drawing.Size(255, 20)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 77)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Company"
        '
        'TextBox_LTS_Company
        '
        Me.TextBox_LTS_Company.Location = New System.Drawing.Point(110, 74)
        Me.TextBox_LTS_Company.Name = "TextBox_LTS_Company"
        Me.TextBox_LTS_Company.Size = New System.Drawing.Size(255, 20)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 103)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Operator"
        '
        'TextBox_LTS_Operator
        '
        Me.TextBox_LTS_Operator.Location = New System.Drawing.Point(110, 100)
        Me.TextBox_LTS_Operator.Name = "TextBox_LTS_Operator"
        Me.TextBox_LTS_Operator.Size = New System.Drawing.Size(255, 20)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 129)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Fiber ID"
        '
        'TextBox_LTS_FiberID
        '
        Me.TextBox_LTS_FiberID.Location = New System.Drawing.Point(110, 126)
        Me.TextBox_LTS_FiberID.Name = "TextBox_LTS_FiberID"
        Me.TextBox_LTS_FiberID.Size = New System.Drawing.Size(255, 20)
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 155)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Cable ID"
        '
        'TextBox_LTS_CableID
        '
        Me.TextBox_LTS_CableID.Location = New System.Drawing.Point(110, 152)
        Me.TextBox_LTS_CableID.Name = "TextBox_LTS_CableID"
        Me.TextBox_LTS_CableID.Size = New System.Drawing.Size(255, 20)
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(10, 181)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "Fiber Type"
        '
        'TextBox_LTS_FiberType
        '
        Me.TextBox_LTS_FiberType.Location = New System.Drawing.Point(110, 178)
        Me.TextBox_LTS_FiberType.Name = "TextBox_LTS_FiberType"
        Me.TextBox_LTS_FiberType.Size = New System.Drawing.Size(255, 20)
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(10, 207)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Cable Type"
        '
        'TextBox_LTS_CableType
        '
        Me.TextBox_LTS_CableType.Location = New System.Drawing.Point(110, 204)
        Me.TextBox_LTS_CableType.Name = "TextBox_LTS_CableType"
        Me.TextBox_LTS_CableType.Size = New System.Drawing.Size(255, 20)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 233)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Location From"
        '
        'TextBox_LTS_LocationFrom
        '
        Me.TextBox_LTS_LocationFrom.Location = New System.Drawing.Point(110, 230)
        Me.TextBox_LTS_LocationFrom.Name = "TextBox_LTS_LocationFrom"
        Me.TextBox_LTS_LocationFrom.Size = New System.Drawing.Size(255, 20)
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(10, 259)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "Location To"
        '
        'TextBox_LTS_LocationTo
        '
        Me.TextBox_LTS_LocationTo.Location = New System.Drawing.Point(110, 256)
        Me.TextBox_LTS_LocationTo.Name = "TextBox_LTS_LocationTo"
        Me.TextBox_LTS_LocationTo.Size = New System.Drawing.Size(255, 20)
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 285)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Notes"
        '
        'TextBox_LTS_Notes
        '
        Me.TextBox_LTS_Notes.Location = New System.Drawing.Point(110, 282)
        Me.TextBox_LTS_Notes.Multiline = True
        Me.TextBox_LTS_Notes.Name = "TextBox_LTS_Notes"
        Me.TextBox_LTS_Notes.Size = New System.Drawing.Size(255, 80)
        '
        'Button_LTS_ApplyHeaderToFile
        '
        Me.Button_LTS_ApplyHeaderToFile.Location = New System.Drawing.Point(110, 372)
        Me.Button_LTS_ApplyHeaderToFile.Name = "Button_LTS_ApplyHeaderToFile"
        Me.Button_LTS_ApplyHeaderToFile.Size = New System.Drawing.Size(125, 24)
        Me.Button_LTS_ApplyHeaderToFile.Text = "Apply to File"
        '
        'Button_LTS_ApplyHeaderToAllFiles
        '
        Me.Button_LTS_ApplyHeaderToAllFiles.Location = New System.Drawing.Point(240, 372)
        Me.Button_LTS_ApplyHeaderToAllFiles.Name = "Button_LTS_ApplyHeaderToAllFiles"
        Me.Button_LTS_ApplyHeaderToAllFiles.Size = New System.Drawing.Size(125, 24)
        Me.Button_LTS_ApplyHeaderToAllFiles.Text = "Apply to All Files"
        '
        'GroupBox_LTS_Images
        '
        Me.GroupBox_LTS_Images.Controls.Add(Me.TextBox_LTS_Image1_Label)
        Me.GroupBox_LTS_Images.Controls.Add(Me.PictureBox_LTS_Image1)
        Me.GroupBox_LTS_Images.Controls.Add(Me.Button_LTS_Image1_SelectClear)
        Me.GroupBox_LTS_Images.Controls.Add(Me.TextBox_LTS_Image2_Label)
        Me.GroupBox_LTS_Images.Controls.Add(Me.PictureBox_LTS_Image2)
        Me.GroupBox_LTS_Images.Controls.Add(Me.Button_LTS_Image2_SelectClear)
        Me.GroupBox_LTS_Images.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox_LTS_Images.Name = "GroupBox_LTS_Images"
        Me.GroupBox_LTS_Images.Size = New System.Drawing.Size(562, 200)
        Me.GroupBox_LTS_Images.Text = "Images"
        '
        'TextBox_LTS_Image1_Label
        '
        Me.TextBox_LTS_Image1_Label.Location = New System.Drawing.Point(10, 20)
        Me.TextBox_LTS_Image1_Label.Name = "TextBox_LTS_Image1_Label"
        Me.TextBox_LTS_Image1_Label.Size = New System.Drawing.Size(200, 20)
        '
        'PictureBox_LTS_Image1
        '
        Me.PictureBox_LTS_Image1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox_LTS_Image1.Location = New System.Drawing.Point(10, 45)
        Me.PictureBox_LTS_Image1.Name = "PictureBox_LTS_Image1"
        Me.PictureBox_LTS_Image1.Size = New System.Drawing.Size(200, 115)
        Me.PictureBox_LTS_Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Button_LTS_Image1_SelectClear
        '
        Me.Button_LTS_Image1_SelectClear.Location = New System.Drawing.Point(10, 165)
        Me.Button_LTS_Image1_SelectClear.Name = "Button_LTS_Image1_SelectClear"
        Me.Button_LTS_Image1_SelectClear.Size = New System.Drawing.Size(200, 24)
        Me.Button_LTS_Image1_SelectClear.Text = "Select Image"
        '
        'TextBox_LTS_Image2_Label
        '
        Me.TextBox_LTS_Image2_Label.Location = New System.Drawing.Point(230, 20)
        Me.TextBox_LTS_Image2_Label.Name = "TextBox_LTS_Image2_Label"
        Me.TextBox_LTS_Image2_Label.Size = New System.Drawing.Size(200, 20)
        '
        'PictureBox_LTS_Image2
        '
        Me.PictureBox_LTS_Image2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox_LTS_Image2.Location = New System.Drawing.Point(230, 45)
        Me.PictureBox_LTS_Image2.Name = "PictureBox_LTS_Image2"
        Me.PictureBox_LTS_Image2.Size = New System.Drawing.Size(200, 115)
        Me.PictureBox_LTS_Image2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Button_LTS_Image2_SelectClear
        '
        Me.Button_LTS_Image2_SelectClear.Location = New System.Drawing.Point(230, 165)
        Me.Button_LTS_Image2_SelectClear.Name = "Button_LTS_Image2_SelectClear"
        Me.Button_LTS_Image2_SelectClear.Size = New System.Drawing.Size(200, 24)
        Me.Button_LTS_Image2_SelectClear.Text = "Select Image"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(1264, 761)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.MainMenu)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "frmMain"
        Me.LTSContextMenuStrip.ResumeLayout(False)
        Me.EventContextMenu.ResumeLayout(False)
        Me.ContextMenuStrip_FileListDirectoryTextBox.ResumeLayout(False)
        Me.FileList_ContextMenuStrip.ResumeLayout(False)
        Me.GroupBox_LTS_Images.ResumeLayout(False)
        Me.GroupBox_LTS_Images.PerformLayout()
        Me.GroupBox_LTS_Header.ResumeLayout(False)
        Me.GroupBox_LTS_Header.PerformLayout()
        Me.GroupBox_LTS_File.ResumeLayout(False)
        Me.TableLayoutPanel_ProjectNotes.ResumeLayout(False)
        Me.TableLayoutPanel_ProjectNotes.PerformLayout()
        Me.TableLayoutPanel_ProjectThresholds.ResumeLayout(False)
        Me.TableLayoutPanel_ProjectThresholds.PerformLayout()
        Me.TableLayoutPanel_ProjectParameters.ResumeLayout(False)
        Me.TableLayoutPanel_ProjectParameters.PerformLayout()
        Me.Panel_ProjectProperties.ResumeLayout(False)
        Me.Panel_ProjectProperties.PerformLayout()
        Me.Panel_OTDRGraph.ResumeLayout(False)
        Me.Tab_LTS.ResumeLayout(False)
        Me.Tab_Scope.ResumeLayout(False)
        Me.Tab_Scope.PerformLayout()
        Me.Tab_Schematic.ResumeLayout(False)
        Me.Tab_EventTable.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.LTS_Tab_Page.ResumeLayout(False)
        Me.TLS_Tab_Page.ResumeLayout(False)
        Me.OSA_Tab_Page.ResumeLayout(False)
        Me.OTDR_Tab_Page.ResumeLayout(False)
        Me.Tab_Control.ResumeLayout(False)
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainMenu.ResumeLayout(False)
        CType(Me.LTS_DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_LTS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatsExpanded, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Table, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Stats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer10.Panel1.ResumeLayout(False)
        Me.SplitContainer10.Panel1.PerformLayout()
        Me.SplitContainer10.Panel2.ResumeLayout(False)
        Me.SplitContainer10.Panel2.PerformLayout()
        CType(Me.SplitContainer10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer10.ResumeLayout(False)
        Me.SplitContainer6.Panel1.ResumeLayout(False)
        Me.SplitContainer6.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer6.ResumeLayout(False)
        Me.SplitContainer5.Panel1.ResumeLayout(False)
        Me.SplitContainer5.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer5.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.PerformLayout()
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
