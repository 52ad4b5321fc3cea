Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The start: frmMain's default instance shown as the program shows it, so frmMain_Load runs on
''' a first run's settings (Documents is $HOME under Mono).
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub LoadListsTheWorkingFolderKeepsOnlyTheOtdrPageAndBuildsTheMenus()
        ' The folder, a subfolder and one .sor are made before Main first shows the form, so
        ' frmMain_Load has them to list.
        Dim folder = Path.Combine(FileIO.SpecialDirectories.MyDocuments, "PriteNor v2", "Downloads")
        Directory.CreateDirectory(Path.Combine(folder, "Site B"))
        BriveDexUploads.WriteSor(folder, "fiber.sor", BriveDexUploads.OtdrUpload())

        Dim form = Main
        ' The file list scan runs on a BackgroundWorker; DoEvents lets its completion come back to
        ' this thread, and the 20-second limit keeps a stuck scan from hanging the test.
        Dim until = Now.AddSeconds(20)
        Do While form.BackgroundWorker_UpdateFileList.IsBusy And Now < until
            Application.DoEvents()
        Loop

        ' Trailing separators are dropped and backslashes become forward slashes, so the path
        ' compares equal whichever form the text box shows.
        Assert.Equal(folder, form.TextBox_FileListDirectory.Text.TrimEnd("\"c, "/"c).Replace("\", "/"))
        Assert.Equal({"fiber.sor"}, form.ListView_FileList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        ' The project list leads with the [BACK] entry, then the subfolders.
        Assert.Equal({"[BACK]", "Site B"}, form.ListView_ProjectList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.Equal({"OTDR_Tab_Page"}, form.Tab_Control.TabPages.Cast(Of TabPage).Select(Function(p) p.Name))

        ' OTDR_DrawMenuBar's menus; Settings, Tools, File Transfer and the simulator stay out.
        Dim shown = Function(items As ToolStripItemCollection) items.Cast(Of ToolStripItem).Where(Function(i) TypeOf i IsNot ToolStripSeparator).ToArray()
        ' The shown function drops separators, so only named items are compared; the submenus
        ' below are compared as item instances rather than by their text.
        Assert.Equal({"File", "Edit", "Features", "Help"}, shown(form.MainMenu.Items).Select(Function(i) i.Text))
        Assert.Equal({"Open Folder", "Print", "Print Preview", "Print Batch", "Export CSV", "Exit"}, shown(form.Menu_File.DropDownItems).Select(Function(i) i.Text))
        Assert.Equal({form.Menu_Edit_SetLaunch, form.Menu_Edit_SetReceive, form.Menu_Edit_SetLaunchReceive, form.Menu_Edit_SetTestStandard_Primary,
                      form.Menu_Edit_SetTestStandard_Selection, form.Menu_Edit_SetTestStandard_Folder}, shown(form.Menu_Edit.DropDownItems))
        Assert.Equal({form.Menu_Features_MacroBend, form.Menu_Features_Bidirectional, form.Menu_Features_ReportLogo, form.Menu_Features_ClearReportLogo}, shown(form.Menu_Features.DropDownItems))
        Assert.Equal({form.Menu_Help_Help, form.Menu_Help_About}, shown(form.Menu_Help.DropDownItems))
    End Sub

End Class
