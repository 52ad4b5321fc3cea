Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents Menu_Tools_Connect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_7000AFirmwareUpdate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_LoadResourceFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_About As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_Help As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Menu_Help_Tutorial As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Print As System.Windows.Forms.ToolStripButton
    Public WithEvents TSB_PrintPreview As System.Windows.Forms.ToolStripButton
    Public WithEvents TSB_IOR As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents TSB_IOR_Box As System.Windows.Forms.ToolStripTextBox
    Public WithEvents TSB_LossMode_Hide As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_LossMode_Splice As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_LossMode_LSA As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_DBOffset As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents TSB_DBOffset_Box As System.Windows.Forms.ToolStripTextBox
    Public WithEvents TSB_Unit_Km As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Unit_Kf As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Unit_Mi As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Zoom_1x As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Zoom_2x As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Zoom_4x As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Zoom_8x As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_Zoom_16x As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TSB_ConnectionStatus As System.Windows.Forms.ToolStripLabel
    Public WithEvents ScaleMinTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents ScaleMaxTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents PassMinTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents PassMaxTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents SpanBeginTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents SpanEndTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents AutoSizeButton As System.Windows.Forms.ToolStripButton
    Public WithEvents PowerTilt As System.Windows.Forms.ToolStripButton
    Public WithEvents OSA_PrintDocument As System.Drawing.Printing.PrintDocument
    Public WithEvents OSA_PrintDialog As System.Windows.Forms.PrintDialog
    Public WithEvents OSA_PrintPreviewControl As System.Windows.Forms.PrintPreviewControl
    Public WithEvents OSA_PrintPreviewDialog As System.Windows.Forms.PrintPreviewDialog
    Public WithEvents TSB_TLS_SaveAsButton As System.Windows.Forms.ToolStripButton
    Public WithEvents TSB_TLS_LoadButton As System.Windows.Forms.ToolStripButton
    Public WithEvents TSB_TLS_ClearButton As System.Windows.Forms.ToolStripButton
    Public WithEvents TSB_LTS_JumpToTextBox As System.Windows.Forms.ToolStripTextBox
    Public WithEvents TSB_LTS_chk850 As System.Windows.Forms.ToolStripButton
End Class
