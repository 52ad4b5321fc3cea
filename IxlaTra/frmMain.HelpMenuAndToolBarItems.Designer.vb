Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Tools_Connect As New ToolStripMenuItem
    Public WithEvents Menu_Help As New ToolStripMenuItem
    Public WithEvents Menu_Help_7000AFirmwareUpdate As New ToolStripMenuItem
    Public WithEvents Menu_Help_LoadResourceFiles As New ToolStripMenuItem
    Public WithEvents Menu_Help_About As New ToolStripMenuItem
    Public WithEvents Menu_Help_Help As New ToolStripMenuItem
    Public WithEvents Menu_Help_Tutorial As New ToolStripMenuItem
    Public WithEvents TSB_Print As New ToolStripButton
    Public WithEvents TSB_PrintPreview As New ToolStripButton
    Public WithEvents TSB_IOR As New ToolStripDropDownButton
    Public WithEvents TSB_IOR_Box As New ToolStripTextBox
    Public WithEvents TSB_LossMode_Hide As New ToolStripMenuItem
    Public WithEvents TSB_LossMode_Splice As New ToolStripMenuItem
    Public WithEvents TSB_LossMode_LSA As New ToolStripMenuItem
    Public WithEvents TSB_DBOffset As New ToolStripDropDownButton
    Public WithEvents TSB_DBOffset_Box As New ToolStripTextBox
    Public WithEvents TSB_Unit_Km As New ToolStripMenuItem
    Public WithEvents TSB_Unit_Kf As New ToolStripMenuItem
    Public WithEvents TSB_Unit_Mi As New ToolStripMenuItem
    Public WithEvents TSB_Zoom_1x As New ToolStripMenuItem
    Public WithEvents TSB_Zoom_2x As New ToolStripMenuItem
    Public WithEvents TSB_Zoom_4x As New ToolStripMenuItem
    Public WithEvents TSB_Zoom_8x As New ToolStripMenuItem
    Public WithEvents TSB_Zoom_16x As New ToolStripMenuItem
    Public WithEvents TSB_ConnectionStatus As New ToolStripLabel
    Public WithEvents ScaleMinTextBox As New ToolStripTextBox
    Public WithEvents ScaleMaxTextBox As New ToolStripTextBox
    Public WithEvents PassMinTextBox As New ToolStripTextBox
    Public WithEvents PassMaxTextBox As New ToolStripTextBox
    Public WithEvents SpanBeginTextBox As New ToolStripTextBox
    Public WithEvents SpanEndTextBox As New ToolStripTextBox
    Public WithEvents AutoSizeButton As New ToolStripButton("Auto Scale")
    Public WithEvents PowerTilt As New ToolStripButton("Power Tilt")
    Public WithEvents OSA_PrintDocument As New Printing.PrintDocument
    Public WithEvents OSA_PrintDialog As New PrintDialog
    Public WithEvents OSA_PrintPreviewControl As New PrintPreviewControl
    Public WithEvents OSA_PrintPreviewDialog As New PrintPreviewDialog
    Public WithEvents TSB_TLS_SaveAsButton As New ToolStripButton
    Public WithEvents TSB_TLS_LoadButton As New ToolStripButton
    Public WithEvents TSB_TLS_ClearButton As New ToolStripButton
    Public WithEvents TSB_LTS_JumpToTextBox As New ToolStripTextBox
    Public WithEvents TSB_LTS_chk850 As New ToolStripButton
End Class
