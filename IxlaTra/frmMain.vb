' Holds state for the main window and no logic of its own: controls for showing file list scan
' progress, handles for a connection thread and a script thread, counters for laying out report
' pages, loaded instrument data, Win32 imports for pausing and faking key presses, and display
' names for instrument models. Most fields are Public, so other parts of the class and other code
' can read and change them directly.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Properties"
#Region "Mode"
    'FORM PROPERTIES;
    Private FileList_FileData() As Byte
#End Region
#Region "Progressbar & FileList Scanning"
    ''' <summary>
    ''' The panel, label and bar together make up one progress display for scanning the file list.
    ''' </summary>
    Private FileListScanPanel As System.Windows.Forms.Panel
    Private FileListScanLabel As System.Windows.Forms.Label
    Private FileListScanBar As System.Windows.Forms.ProgressBar

#End Region
#Region "Form Control"
#End Region
#End Region
#Region "Designer Fields"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region
#Region "Threading"
    Public ConnectionManagerThread As System.Threading.Thread
#End Region

#Region "Menu Files"
#Region "Properties"
#End Region
#End Region
#Region "Menu Edit"
#Region "Properties"
#End Region
#End Region
#Region "Menu Features"
#Region "Properties"
#End Region
#End Region
#Region "Menu Settings"
#Region "Properties"
#End Region
#End Region
#Region "Menu Tools"
#Region "Properties"

#End Region
#End Region
#Region "Menu Help"
#Region "Properties"
#End Region
#End Region
#Region "ToolStripDefaultButtons"
#Region "Properties"

#End Region
#End Region

    ''' <summary>
    ''' Array fields like this one and ScopeImages stay Nothing until assigned, so indexing them
    ''' before then throws a NullReferenceException.
    ''' </summary>
    Public PortNamesListSave() As String
    Public SafeBaseStream As IO.Stream

    Public DebugPasswordCounter As Integer
    Public SpliceSlopeAdjust As Single '----------This can be manipulated to smooth out the trend line to make it more or less affected by outliers
    Public ScopeImageFromBitmap As Bitmap
    Public OTDR As Class_OTDR

    '-------PDF Report Variables
    Public oStringFormat As System.Drawing.StringFormat
    ''' <summary>
    ''' Because these are Short, the total width, row position and page number can reach at most
    ''' 32767.
    ''' </summary>
    Public nTotalWidth As Short
    Public nRowPos As Short
    Public NewPage As Boolean
    Public nPageNo As Short
    '-------------------------

    Private Const VK_SNAPSHOT As Integer = &H2C
    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds, so calling it on the UI
    ''' thread freezes the form for that time.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' Paired with VK_SNAPSHOT, this can synthesize a Print Screen key press through user32.
    ''' </summary>
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As IntPtr)

    Public RunScriptThread As System.Threading.Thread
    Public LastScriptPath As String
#Region "Properties"

#End Region
    Public LTSDumpFileName As String
    Public LTS_LoadedFile As LTS
    Public ScopeImages As PictureBox()

    Private Const BrandedTitle As String = "WELSAVO Software Suite v2"

    ''' <summary>
    ''' The numeric suffixes do not map one-to-one to names: _1 and _11 share one string, as do _12
    ''' and _14, so a display name alone cannot tell which suffix produced it.
    ''' </summary>
    Private Const ModelName_0 As String = "WELSAVO OVX (OTDR)"
    Private Const ModelName_0a As String = "WELSAVO OVX-E (OTDR)"
    Private Const ModelName_1 As String = "WELSAVO OVP (OTDR)"
    Private Const ModelName_2 As String = "TLS (Tunable Source)"
    Private Const ModelName_3 As String = "TBD"
    Private Const ModelName_4 As String = "TBD"
    Private Const ModelName_10 As String = "TBD"
    Private Const ModelName_11 As String = "WELSAVO OVP (OTDR)"
    Private Const ModelName_12 As String = "WELSAVO OVR Bobcat II (OTDR)" 'SmartOTDR
    Private Const ModelName_13 As String = "WELSAVO OSR-80 (OSA)"
    Private Const ModelName_14 As String = "WELSAVO OVR Bobcat II (OTDR)" 'SmartOTDR
    Private Const ModelName_20 As String = "TBD" 'SmartOTDR
    Private Const ModelName_25 As String = "WELSAVO OV4"

End Class
