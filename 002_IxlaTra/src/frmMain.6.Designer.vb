Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Edit_SetLaunch_Primary As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetLaunch_Selected As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetLaunch_Folder As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetReceive As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetReceive_Primary As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetReceive_Selected As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetReceive_Folder As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetLaunchReceive As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetLaunchReceive_Primary As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetLaunchReceive_Selection As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetLaunchReceive_Folder As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_ANSI_TIA_568_3_E_2022 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_ISO_IEC_14763_3_2014 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_ISO_IEC_11801_2017 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_EN_50173_2018 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_SX_OM1 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_SX_OM2 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_LX_OMX As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_S_OM3 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_S_OM4 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_LX4_OMX As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_40G_SR4_OM3 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_40G_SR4_OM4 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR4_OM3 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR4_OM4 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR10_OM3 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR10_OM4 As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_LX_SM As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_LX_SM As ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_E_SM As ToolStripMenuItem
End Class
