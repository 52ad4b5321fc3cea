Imports System.IO

Public Class BriveDexTests

    Private Shared Function TempPath(name As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "brivedex-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, name)
    End Function

    <Fact>
    Public Sub OtdrUploadBecomesASorThatTheProgramLoadsWithEvents()
        Dim upload As New WELSAVO_OTDR_File
        Assert.True(upload.Parse(BriveDexUploads.OtdrUpload()))
        Dim sorPath = TempPath("upload.sor")
        upload.SaveAsTelcordiaFile(sorPath)

        Dim trace As New OTDR_Trace_Class(sorPath)
        Assert.True(trace.Load())
        Assert.Equal(BriveDexUploads.SamplePoints, trace.ZedGraph.PointList.Count)
        Assert.Equal("Fiber 12", trace.Header.FiberID)
        Assert.Equal(1550000, trace.WavelengthInPicometers)
        Assert.Equal(New DateTime(2024, 5, 6, 7, 8, 0), trace.TimeStamp)
        ' The trace keeps its launch level (raw 30000 is 30 dB) and its 0.5 m spacing at IOR 1.468.
        Assert.Equal(30.0, trace.ZedGraph.PointList(0).Y, 3)
        Assert.Equal(2000 * 0.5 * 1.499 / 1.4681 / 1000, trace.ZedGraph.PointList(2000).X, 4)
        Dim found As New List(Of String)
        For Each ev As OTDR_Event_Class In trace.Events.Collection
            If Not ev.Flags.Span Then found.Add(ev.Index & ":" & ev.Loss & ":" & ev.Flags.Reflective & ":" & ev.Flags.EOF)
        Next
        Assert.Equal({"2000:0.3:False:False", "4000:0.5:True:False", "6000:0:True:True"}, found)
    End Sub

    <Fact>
    Public Sub PmUploadBecomesACsvThatTheLtsTabReads()
        Dim upload As New WELSAVO_PM_File
        Assert.True(upload.Parse(BriveDexUploads.PmUpload()))
        Dim csvPath = TempPath("upload.csv")
        upload.SaveAsCsv(csvPath)

        ' What Class_OTDR_LTS_Tab.SetFile reads before it fills frmMain's grid.
        Dim lts As New Class_LTS_File(csvPath)
        Assert.True(lts.valid)
        Assert.Equal(LTS_File_Format.PowerMeterCSV, lts.format)
        Dim m = lts.measurements(0)
        Assert.Equal(1550, CInt(m.wavelength))
        Assert.Equal(-12.34, m.absolute, 2)
        Assert.Equal(-9.24, m.relative, 2)
        Assert.Equal(-3.1, m.reference, 2)
        Assert.True(m.relativeFlag And m.thresholdEnabled And m.passed)
        Assert.Equal(New DateTime(2024, 5, 6, 7, 8, 0), lts.time.vbDateTime)
    End Sub

End Class
