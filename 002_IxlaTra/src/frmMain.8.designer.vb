Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Edit_SetTestStandard_Folder_1G_SX_OM1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_1G_SX_OM2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_1G_LX_OMX As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_10G_S_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_10G_S_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_10G_LX4_OMX As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_40G_SR4_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_40G_SR4_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_100G_SR4_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_100G_SR4_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_100G_SR10_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_100G_SR10_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_1G_LX_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_10G_LX_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_10G_E_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_10G_L_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_40G_LR4_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_100G_LR4_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_MacroBend As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_Bidirectional As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_FileTransfer As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_Simulator As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_ReportLogo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_ClearReportLogo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Features_IDGenerator As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings_AnalysisMode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings_AnalysisMode_Certification As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings_AnalysisMode_TroubleShooting As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings_GraphCursorSnap As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings_GraphCursorSnap_ClickOnce As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Settings_GraphCursorSnap_ClickHold As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_Download As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Tools_SetDirectory As System.Windows.Forms.ToolStripMenuItem
End Class
