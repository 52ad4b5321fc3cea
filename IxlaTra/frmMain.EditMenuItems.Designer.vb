Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Edit_SetLaunch_Primary As New ToolStripMenuItem(My.Resources.str_Primary_trace)
    Public WithEvents Menu_Edit_SetLaunch_Selected As New ToolStripMenuItem(My.Resources.str_Selected_traces)
    Public WithEvents Menu_Edit_SetLaunch_Folder As New ToolStripMenuItem(My.Resources.str_All_traces_in_folder)
    Public WithEvents Menu_Edit_SetReceive As New ToolStripMenuItem(My.Resources.str_Set_last_event_as_receive)
    Public WithEvents Menu_Edit_SetReceive_Primary As New ToolStripMenuItem(My.Resources.str_Primary_trace)
    Public WithEvents Menu_Edit_SetReceive_Selected As New ToolStripMenuItem(My.Resources.str_Selected_traces)
    Public WithEvents Menu_Edit_SetReceive_Folder As New ToolStripMenuItem(My.Resources.str_All_traces_in_folder)
    Public WithEvents Menu_Edit_SetLaunchReceive As New ToolStripMenuItem(My.Resources.str_Set_first_and_last_event_as_launch_slash_receive)
    Public WithEvents Menu_Edit_SetLaunchReceive_Primary As New ToolStripMenuItem(My.Resources.str_Primary_trace)
    Public WithEvents Menu_Edit_SetLaunchReceive_Selection As New ToolStripMenuItem(My.Resources.str_Selected_traces)
    Public WithEvents Menu_Edit_SetLaunchReceive_Folder As New ToolStripMenuItem(My.Resources.str_All_traces_in_folder)
    Public WithEvents Menu_Edit_SetTestStandard_Primary As New ToolStripMenuItem(My.Resources.str_Set_test_standard_dash_Primary_trace)
    Public WithEvents Menu_Edit_SetTestStandard_Selection As New ToolStripMenuItem(My.Resources.str_Set_test_standard_dash_Selected_traces)
    Public WithEvents Menu_Edit_SetTestStandard_Folder As New ToolStripMenuItem(My.Resources.str_Set_test_standard_dash_All_traces_in_folder)
    ''' <summary>
    ''' Each standard needs its own item in the Primary, Selection and Folder menus. A ToolStripItem
    ''' can have only one owner, and adding it to a second drop-down removes it from the first.
    ''' </summary>
    Public WithEvents Menu_Edit_SetTestStandard_Primary_ANSI_TIA_568_3_E_2022 As New ToolStripMenuItem("ANSI/TIA 568.3-E: 2022")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_ISO_IEC_14763_3_2014 As New ToolStripMenuItem("ISO/IEC 14763-3: 2014")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_ISO_IEC_11801_2017 As New ToolStripMenuItem("ISO/IEC 11801: 2017")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_EN_50173_2018 As New ToolStripMenuItem("EN 50173: 2018")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_SX_OM1 As New ToolStripMenuItem("1G-SX OM1")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_SX_OM2 As New ToolStripMenuItem("1G-SX OM2")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_LX_OMX As New ToolStripMenuItem("1G-LX OMx")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_S_OM3 As New ToolStripMenuItem("10G-S OM3")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_S_OM4 As New ToolStripMenuItem("10G-S OM4")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_LX4_OMX As New ToolStripMenuItem("10G-LX4 OMx")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_40G_SR4_OM3 As New ToolStripMenuItem("40G-SR4 OM3")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_40G_SR4_OM4 As New ToolStripMenuItem("40G-SR4 OM4")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR4_OM3 As New ToolStripMenuItem("100G-SR4 OM3")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR4_OM4 As New ToolStripMenuItem("100G-SR4 OM4")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR10_OM3 As New ToolStripMenuItem("100G-SR10 OM3")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_100G_SR10_OM4 As New ToolStripMenuItem("100G-SR10 OM4")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_1G_LX_SM As New ToolStripMenuItem("1G-LX SM")
    ''' <summary>
    ''' The text reads "10G-LX4 SM" and lines up with STANDARD_10G_LX4_SM, even though the field
    ''' name has no 4. The Selection and Folder counterparts follow the same pattern.
    ''' </summary>
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_LX_SM As New ToolStripMenuItem("10G-LX4 SM")
    Public WithEvents Menu_Edit_SetTestStandard_Primary_10G_E_SM As New ToolStripMenuItem("10G-E SM")
End Class
