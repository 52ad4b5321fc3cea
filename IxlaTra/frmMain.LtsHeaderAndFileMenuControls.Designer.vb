Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox_LTS_Operator As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents GroupBox_LTS_Images As GroupBox
    Friend WithEvents GroupBox_LTS_Header As GroupBox
    Friend WithEvents GroupBox_LTS_File As GroupBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBox_LTS_Date As TextBox
    Friend WithEvents Button_LTS_ApplyHeaderToFile As Button
    Friend WithEvents Button_LTS_ApplyHeaderToAllFiles As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBox_LTS_FiberID As TextBox
    Friend WithEvents TextBox_LTS_CableID As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents TextBox_LTS_Notes As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents TextBox_LTS_LocationFrom As TextBox
    Friend WithEvents TextBox_LTS_LocationTo As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents TextBox_LTS_FiberType As TextBox
    Friend WithEvents TextBox_LTS_CableType As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents OpenFileDialog_LTS As OpenFileDialog
    Friend WithEvents Column_Wavelength As DataGridViewTextBoxColumn
    Friend WithEvents Column_Absolute As DataGridViewTextBoxColumn
    Friend WithEvents Column_Relative As DataGridViewTextBoxColumn
    Friend WithEvents Column_Reference As DataGridViewTextBoxColumn
    Friend WithEvents ColumnHeader_CumulativeLoss As ColumnHeader
    Friend WithEvents Button_RemoveEvent As Button
    Friend WithEvents Button_AddEvent As Button
    Friend WithEvents Button_SetEventAsEOF As Button
    Friend WithEvents Button_EventSetReceive As Button
    Friend WithEvents Button_EventSetLaunch As Button
    Friend WithEvents PictureBox_Scope2 As PictureBox
    Friend WithEvents Label_ScopeImage2Filename As Label
    Friend WithEvents Label_ScopeImage1Filename As Label
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents PassFail As DataGridViewTextBoxColumn
    Friend WithEvents Loss As DataGridViewTextBoxColumn
    Friend WithEvents Budget As DataGridViewTextBoxColumn
    Friend WithEvents Margin As DataGridViewTextBoxColumn
    Public WithEvents Menu_File As New ToolStripMenuItem
    Public WithEvents Menu_File_Open As New ToolStripMenuItem
    Public WithEvents Menu_File_ExportCSV As New ToolStripMenuItem
    Public WithEvents Menu_File_Print As New ToolStripMenuItem
    Public WithEvents Menu_File_PrintPreview As New ToolStripMenuItem
    Public WithEvents Menu_File_PrintBatch As New ToolStripMenuItem
    Public WithEvents Menu_File_Exit As New ToolStripMenuItem
    Public WithEvents Menu_File_SaveScript As New ToolStripMenuItem("Save Script")
    Public WithEvents Menu_File_LoadScript As New ToolStripMenuItem("Load Script")
    Public WithEvents Menu_File_ClearScript As New ToolStripMenuItem("Clear Script")
    Public WithEvents Menu_Edit As New ToolStripMenuItem(My.Resources.str_Edit)
    Public WithEvents Menu_Edit_SetLaunch As New ToolStripMenuItem(My.Resources.str_Set_first_event_as_launch)
End Class
