Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_L_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_40G_LR4_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_LR4_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_ANSI_TIA_568_3_E_2022 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_ISO_IEC_14763_3_2014 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_ISO_IEC_11801_2017 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_EN_50173_2018 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_1G_SX_OM1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_1G_SX_OM2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_1G_LX_OMX As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_10G_S_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_10G_S_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_10G_LX4_OMX As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_40G_SR4_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_40G_SR4_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_100G_SR4_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_100G_SR4_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_100G_SR10_OM3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_100G_SR10_OM4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_1G_LX_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_10G_LX_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_10G_E_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_10G_L_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_40G_LR4_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Selection_100G_LR4_SM As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_ANSI_TIA_568_3_E_2022 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_ISO_IEC_14763_3_2014 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_ISO_IEC_11801_2017 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Edit_SetTestStandard_Folder_EN_50173_2018 As System.Windows.Forms.ToolStripMenuItem
End Class
