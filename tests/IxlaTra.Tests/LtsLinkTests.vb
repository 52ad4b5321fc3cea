Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The LTS sub-tab's power-meter link as Button_LTS_Measurement_Link_Click does it: SetFile fills
''' the default frmMain's DataGridView_LTS, and the file saved on the trace is read back from its
''' TTI_LTS block.
''' </summary>
Public Class LtsLinkTests

    <Fact>
    Public Sub LinkedCsvShowsInTheTableAndSurvivesSaveAndReload()
        Dim folder = BriveDexUploads.NewFolder()
        Dim pm As New WELSAVO_PM_File
        Assert.True(pm.Parse(BriveDexUploads.PmUpload()))
        Dim csvPath = Path.Combine(folder, "pm.csv")
        pm.SaveAsCsv(csvPath)
        Dim sorPath = BriveDexUploads.WriteSor(folder, "trace.sor", BriveDexUploads.OtdrUpload())

        Dim tab As New Class_OTDR_LTS_Tab
        tab.SetFile(csvPath)
        Dim row = CType(Main.Controls.Find("DataGridView_LTS", True).Single(), DataGridView).Rows(0)
        Assert.Equal({"1550", "-12.34", "-9.24", "-3.1"}, row.Cells.Cast(Of DataGridViewCell).Take(4).Select(Function(c) CStr(c.Value)))

        Dim trace As New OTDR_Trace_Class(sorPath)
        Assert.True(trace.Load())
        trace.LTSFile = tab.File
        Assert.True(trace.Save())

        Dim reopened As New OTDR_Trace_Class(sorPath)
        Assert.True(reopened.Load())
        Assert.True(reopened.LTSFile.valid)
        Assert.Equal(-12.34, reopened.LTSFile.measurements(0).absolute, 2)
        Assert.Equal(1550, CInt(reopened.LTSFile.measurements(0).wavelength))
    End Sub

End Class
