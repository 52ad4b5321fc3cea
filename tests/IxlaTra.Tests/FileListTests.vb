Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The file list's scan (BackgroundWorker_UpdateFileList's DoWork and RunWorkerCompleted) on a
''' folder of .sor files, its column sort, the sub-folder list's comparer, moving into a
''' sub-folder and back up, and Select Columns, the last two through frmMain's default instance.
''' </summary>
Public Class FileListTests

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    <Fact>
    Public Sub ScanListsReadableTracesWithTheirColumnsAndSortsThem()
        Dim folder = BriveDexUploads.NewFolder()
        Directory.CreateDirectory(Path.Combine(folder, "Project2"))
        BriveDexUploads.WriteSor(folder, "b_1550.sor", BriveDexUploads.OtdrUpload(frequency:=19341))
        BriveDexUploads.WriteSor(folder, "a_1310.sor", BriveDexUploads.OtdrUpload(frequency:=22885))
        File.WriteAllBytes(Path.Combine(folder, "broken.sor"), New Byte(2999) {})
        ' My.Settings is the program's own (Friend); the scan reads FileDirectory from it.
        Dim settings = Type.GetType("IxlaTra.My.MySettings, IxlaTra").GetProperty("Default").GetValue(Nothing)
        settings("FileDirectory") = folder

        Using main As New frmMain
            Dim fileList = CType(main.Controls.Find("ListView_FileList", True).Single(), ListView)
            Dim work As New DoWorkEventArgs(Nothing)
            GetType(frmMain).GetMethod("BackgroundWorker_UpdateFileList_DoWork", Hidden).Invoke(main, {Nothing, work})
            GetType(frmMain).GetMethod("BackgroundWorker_UpdateFileList_RunWorkerCompleted", Hidden).Invoke(main, {Nothing, New RunWorkerCompletedEventArgs(work.Result, Nothing, False)})

            Dim rows = Function() fileList.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToList()
            Assert.Equal(2, fileList.Items.Count)
            Assert.Contains("a_1310.sor|05/06/2024|4.065 Km|1310 nm|100 ns|Fail", rows())
            Assert.Contains("b_1550.sor|05/06/2024|4.065 Km|1550 nm|100 ns|Fail", rows())

            ' A click on the Wavelength header sorts with the numeric comparer; the first click
            ' puts the larger value first, the second click turns it round.
            Assert.NotEqual(IntPtr.Zero, fileList.Handle) ' Mono's ListView sorts once its window exists.
            Dim columnClick = GetType(frmMain).GetMethod("ListView_FileList_ColumnClick", Hidden)
            columnClick.Invoke(main, {Nothing, New ColumnClickEventArgs(3)})
            Assert.Equal("b_1550.sor", fileList.Items(0).Text)
            columnClick.Invoke(main, {Nothing, New ColumnClickEventArgs(3)})
            Assert.Equal("a_1310.sor", fileList.Items(0).Text)
        End Using
    End Sub

    <Theory>
    <InlineData(0, SortOrder.Ascending, "[BACK],Alpha,Beta,Gamma")>
    <InlineData(0, SortOrder.Descending, "[BACK],Gamma,Beta,Alpha")>
    <InlineData(1, SortOrder.Ascending, "[BACK],Gamma,Alpha,Beta")>
    <InlineData(2, SortOrder.Ascending, "[BACK],Beta,Gamma,Alpha")>
    Public Sub ProjectListKeepsBackFirstAndSortsFilesAsNumbersAndDatesAsDates(column As Integer, order As SortOrder, expected As String)
        Dim items = {New ListViewItem({"Gamma", "2", "03/01/2024"}), New ListViewItem({"Alpha", "10", "12/31/2024"}),
                     New ListViewItem("[BACK]"), New ListViewItem({"Beta", "11", "01/02/2023"})}
        Array.Sort(items, New frmMain.ProjectListComparer(column, order))
        Assert.Equal(expected, String.Join(",", items.Select(Function(i) i.Text)))
    End Sub

    ''' <summary>Waits for the file list scan that FileList_Refresh starts, as the message loop would.</summary>
    Private Shared Sub Listed()
        Dim until = Now.AddSeconds(20)
        Do While Main.BackgroundWorker_UpdateFileList.IsBusy And Now < until
            Application.DoEvents()
        Loop
    End Sub

    Private Shared Function Names(list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub DoubleClickOnASubFolderListsItAndBackGoesUp()
        Dim folder = BriveDexUploads.NewFolder()
        Dim site = Path.Combine(folder, "Site B")
        BriveDexUploads.WriteSor(folder, "a.sor", BriveDexUploads.OtdrUpload())
        BriveDexUploads.WriteSor(site, "b.sor", BriveDexUploads.OtdrUpload())
        Listed() ' frmMain_Load's own listing first: it sets the folder of a first run.
        IxlaTra.My.MySettings.Default.FileDirectory = folder
        Main.FileList_Refresh()
        Listed()
        Dim doubleClick = Sub(row As String)
                              Main.ListView_ProjectList.SelectedItems.Clear()
                              Main.ListView_ProjectList.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = row).Selected = True
                              GetType(frmMain).GetMethod("ListView_ProjectList_MouseDoubleClick", Hidden).Invoke(Main, {Nothing, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
                              Listed()
                          End Sub

        doubleClick("Site B")
        Assert.Equal(site, IxlaTra.My.MySettings.Default.FileDirectory)
        Assert.Equal({"b.sor"}, Names(Main.ListView_FileList))
        Assert.Equal({"[BACK]"}, Names(Main.ListView_ProjectList))

        doubleClick("[BACK]")
        Assert.Equal(folder, IxlaTra.My.MySettings.Default.FileDirectory)
        Assert.Equal({"a.sor"}, Names(Main.ListView_FileList))
        Assert.Equal({"[BACK]", "Site B"}, Names(Main.ListView_ProjectList))
    End Sub

    ''' <summary>
    ''' The file list's Select Columns: Save keeps the ticks in the settings, where the dialog
    ''' finds them again, and the list it refreshes gives the unticked columns no width.
    ''' </summary>
    <Fact>
    Public Sub SelectColumnsSaveHidesTheUntickedColumnsAndKeepsTheChoice()
        Dim folder = BriveDexUploads.NewFolder()
        BriveDexUploads.WriteSor(folder, "a.sor", BriveDexUploads.OtdrUpload())
        Listed()
        IxlaTra.My.MySettings.Default.FileDirectory = folder
        Dim selectColumns = Sub() GetType(frmMain).GetMethod("SelectColumnsToolStripMenuItem_Click", Hidden).Invoke(Main, {Nothing, EventArgs.Empty})
        selectColumns()
        Dim dialog = IxlaTra.My.MyProject.Forms.File_List_Column_Select
        dialog.CheckBox_FileListColumnSelect_Range.Checked = False
        dialog.CheckBox_FileListColumnSelect_Pass.Checked = False
        dialog.Button_FileListColumnSelect_Save.PerformClick()
        Listed()

        Assert.Equal({"a.sor"}, Names(Main.ListView_FileList))
        Dim shown = Main.ListView_FileList.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Width > 0)
        Assert.Equal({True, True, False, True, True, False}, shown)
        Dim s = IxlaTra.My.MySettings.Default
        Assert.Equal({True, False, True, True, False}, {s.ColumnEnabled_Date, s.ColumnEnabled_Range, s.ColumnEnabled_Wavelength, s.ColumnEnabled_PulseWidth, s.ColumnEnabled_Pass})
        selectColumns()
        dialog = IxlaTra.My.MyProject.Forms.File_List_Column_Select
        Assert.False(dialog.CheckBox_FileListColumnSelect_Range.Checked)
        Assert.True(dialog.CheckBox_FileListColumnSelect_Wavelength.Checked)
        dialog.Close()
    End Sub

End Class
