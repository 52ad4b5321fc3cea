<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class File_Selection_Interface
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(File_Selection_Interface))
        Me.ListView_FileTransfer_FilesOnInstrument = New System.Windows.Forms.ListView()
        Me.ColumnHeader_FileTransfer_OnInstrument_Selected = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader_FileTransfer_OnInstrument_Type = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader_FileTransfer_OnInstrument_Project = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader_FileTransfer_OnInstrument_Name = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader_FileTransfer_OnInstrument_Date = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip_FileList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllOTDRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectAllScopeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectAllLTSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllFromThisProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectAllFromThisDateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button_SelectFolder = New System.Windows.Forms.Button()
        Me.TextBox_FileTransfer_SavePath = New System.Windows.Forms.TextBox()
        Me.Button_TransferFiles = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ListView_FileTransfer_ProjectsOnInstrument = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip_FileList.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListView_FileTransfer_FilesOnInstrument
        '
        resources.ApplyResources(Me.ListView_FileTransfer_FilesOnInstrument, "ListView_FileTransfer_FilesOnInstrument")
        Me.ListView_FileTransfer_FilesOnInstrument.AllowColumnReorder = True
        Me.ListView_FileTransfer_FilesOnInstrument.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListView_FileTransfer_FilesOnInstrument.CheckBoxes = True
        Me.ListView_FileTransfer_FilesOnInstrument.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader_FileTransfer_OnInstrument_Selected, Me.ColumnHeader_FileTransfer_OnInstrument_Type, Me.ColumnHeader_FileTransfer_OnInstrument_Project, Me.ColumnHeader_FileTransfer_OnInstrument_Name, Me.ColumnHeader_FileTransfer_OnInstrument_Date})
        Me.ListView_FileTransfer_FilesOnInstrument.ContextMenuStrip = Me.ContextMenuStrip_FileList
        Me.ListView_FileTransfer_FilesOnInstrument.FullRowSelect = True
        Me.ListView_FileTransfer_FilesOnInstrument.GridLines = True
        Me.ListView_FileTransfer_FilesOnInstrument.HideSelection = False
        Me.ListView_FileTransfer_FilesOnInstrument.Name = "ListView_FileTransfer_FilesOnInstrument"
        Me.ListView_FileTransfer_FilesOnInstrument.UseCompatibleStateImageBehavior = False
        Me.ListView_FileTransfer_FilesOnInstrument.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader_FileTransfer_OnInstrument_Selected
        '
        resources.ApplyResources(Me.ColumnHeader_FileTransfer_OnInstrument_Selected, "ColumnHeader_FileTransfer_OnInstrument_Selected")
        '
        'ColumnHeader_FileTransfer_OnInstrument_Type
        '
        resources.ApplyResources(Me.ColumnHeader_FileTransfer_OnInstrument_Type, "ColumnHeader_FileTransfer_OnInstrument_Type")
        '
        'ColumnHeader_FileTransfer_OnInstrument_Project
        '
        resources.ApplyResources(Me.ColumnHeader_FileTransfer_OnInstrument_Project, "ColumnHeader_FileTransfer_OnInstrument_Project")
        '
        'ColumnHeader_FileTransfer_OnInstrument_Name
        '
        resources.ApplyResources(Me.ColumnHeader_FileTransfer_OnInstrument_Name, "ColumnHeader_FileTransfer_OnInstrument_Name")
        '
        'ColumnHeader_FileTransfer_OnInstrument_Date
        '
        resources.ApplyResources(Me.ColumnHeader_FileTransfer_OnInstrument_Date, "ColumnHeader_FileTransfer_OnInstrument_Date")
        '
        'ContextMenuStrip_FileList
        '
        resources.ApplyResources(Me.ContextMenuStrip_FileList, "ContextMenuStrip_FileList")
        Me.ContextMenuStrip_FileList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem, Me.SelectNoneToolStripMenuItem, Me.ToolStripSeparator1, Me.SelectAllOTDRToolStripMenuItem, Me.SelectAllScopeToolStripMenuItem, Me.SelectAllLTSToolStripMenuItem, Me.ToolStripSeparator2, Me.SelectAllFromThisProjectToolStripMenuItem, Me.SelectAllFromThisDateToolStripMenuItem})
        Me.ContextMenuStrip_FileList.Name = "ContextMenuStrip_FileList"
        '
        'SelectAllToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllToolStripMenuItem, "SelectAllToolStripMenuItem")
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        '
        'SelectNoneToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectNoneToolStripMenuItem, "SelectNoneToolStripMenuItem")
        Me.SelectNoneToolStripMenuItem.Name = "SelectNoneToolStripMenuItem"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'SelectAllOTDRToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllOTDRToolStripMenuItem, "SelectAllOTDRToolStripMenuItem")
        Me.SelectAllOTDRToolStripMenuItem.Name = "SelectAllOTDRToolStripMenuItem"
        '
        'SelectAllScopeToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllScopeToolStripMenuItem, "SelectAllScopeToolStripMenuItem")
        Me.SelectAllScopeToolStripMenuItem.Name = "SelectAllScopeToolStripMenuItem"
        '
        'SelectAllLTSToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllLTSToolStripMenuItem, "SelectAllLTSToolStripMenuItem")
        Me.SelectAllLTSToolStripMenuItem.Name = "SelectAllLTSToolStripMenuItem"
        '
        'ToolStripSeparator2
        '
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'SelectAllFromThisProjectToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllFromThisProjectToolStripMenuItem, "SelectAllFromThisProjectToolStripMenuItem")
        Me.SelectAllFromThisProjectToolStripMenuItem.Name = "SelectAllFromThisProjectToolStripMenuItem"
        '
        'SelectAllFromThisDateToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllFromThisDateToolStripMenuItem, "SelectAllFromThisDateToolStripMenuItem")
        Me.SelectAllFromThisDateToolStripMenuItem.Name = "SelectAllFromThisDateToolStripMenuItem"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Button_SelectFolder
        '
        resources.ApplyResources(Me.Button_SelectFolder, "Button_SelectFolder")
        Me.Button_SelectFolder.Name = "Button_SelectFolder"
        Me.Button_SelectFolder.UseVisualStyleBackColor = True
        '
        'TextBox_FileTransfer_SavePath
        '
        resources.ApplyResources(Me.TextBox_FileTransfer_SavePath, "TextBox_FileTransfer_SavePath")
        Me.TextBox_FileTransfer_SavePath.Name = "TextBox_FileTransfer_SavePath"
        '
        'Button_TransferFiles
        '
        resources.ApplyResources(Me.Button_TransferFiles, "Button_TransferFiles")
        Me.Button_TransferFiles.Name = "Button_TransferFiles"
        Me.Button_TransferFiles.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me.ListView_FileTransfer_FilesOnInstrument)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.ListView_FileTransfer_ProjectsOnInstrument)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ListView_FileTransfer_ProjectsOnInstrument
        '
        resources.ApplyResources(Me.ListView_FileTransfer_ProjectsOnInstrument, "ListView_FileTransfer_ProjectsOnInstrument")
        Me.ListView_FileTransfer_ProjectsOnInstrument.AllowColumnReorder = True
        Me.ListView_FileTransfer_ProjectsOnInstrument.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListView_FileTransfer_ProjectsOnInstrument.CheckBoxes = True
        Me.ListView_FileTransfer_ProjectsOnInstrument.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.ListView_FileTransfer_ProjectsOnInstrument.FullRowSelect = True
        Me.ListView_FileTransfer_ProjectsOnInstrument.GridLines = True
        Me.ListView_FileTransfer_ProjectsOnInstrument.HideSelection = False
        Me.ListView_FileTransfer_ProjectsOnInstrument.Name = "ListView_FileTransfer_ProjectsOnInstrument"
        Me.ListView_FileTransfer_ProjectsOnInstrument.UseCompatibleStateImageBehavior = False
        Me.ListView_FileTransfer_ProjectsOnInstrument.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'FolderBrowserDialog1
        '
        resources.ApplyResources(Me.FolderBrowserDialog1, "FolderBrowserDialog1")
        '
        'Timer1
        '
        '
        'File_Selection_Interface
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button_TransferFiles)
        Me.Controls.Add(Me.TextBox_FileTransfer_SavePath)
        Me.Controls.Add(Me.Button_SelectFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.DoubleBuffered = True
        Me.Name = "File_Selection_Interface"
        Me.ShowIcon = False
        Me.ContextMenuStrip_FileList.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListView_FileTransfer_FilesOnInstrument As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader_FileTransfer_OnInstrument_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader_FileTransfer_OnInstrument_Date As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader_FileTransfer_OnInstrument_Project As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button_SelectFolder As System.Windows.Forms.Button
    Friend WithEvents TextBox_FileTransfer_SavePath As System.Windows.Forms.TextBox
    Friend WithEvents Button_TransferFiles As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader_FileTransfer_OnInstrument_Selected As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader_FileTransfer_OnInstrument_Type As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ListView_FileTransfer_ProjectsOnInstrument As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ContextMenuStrip_FileList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectNoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllOTDRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectAllScopeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectAllLTSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllFromThisProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectAllFromThisDateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
