Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The file list's scan (BackgroundWorker_UpdateFileList's DoWork and RunWorkerCompleted) on a
''' folder of .sor files, its column sort, and the sub-folder list's comparer.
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

End Class
