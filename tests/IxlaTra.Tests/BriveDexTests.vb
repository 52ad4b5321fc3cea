Imports System.IO

Public Class BriveDexTests

    <Fact>
    Public Sub OtdrUploadBecomesASorThatTheProgramLoadsWithEvents()
        Dim upload As New WELSAVO_OTDR_File
        Assert.True(upload.Parse(BriveDexUploads.OtdrUpload()))
        Dim sorPath = Path.Combine(BriveDexUploads.NewFolder(), "upload.sor")
        upload.SaveAsTelcordiaFile(sorPath)

        Dim trace As New OTDR_Trace_Class(sorPath)
        Assert.True(trace.Load())
        Assert.Equal(BriveDexUploads.SamplePoints, trace.ZedGraph.PointList.Count)
        Assert.Equal("Fiber 12", trace.Header.FiberID)
        Assert.Equal(1550000, trace.WavelengthInPicometers)
        Assert.Equal(New DateTime(2024, 5, 6, 7, 8, 0), trace.TimeStamp)
        ' The trace keeps its launch level (raw 30000 is 30 dB) and its 0.5 m spacing at IOR 1.475
        ' (the program adds 0.0001).
        Assert.Equal(30.0, trace.ZedGraph.PointList(0).Y, 3)
        Assert.Equal(2000 * 0.5 * 1.499 / 1.4751 / 1000, trace.ZedGraph.PointList(2000).X, 4)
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
        Dim csvPath = Path.Combine(BriveDexUploads.NewFolder(), "upload.csv")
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

    <Theory>
    <InlineData(&HAA, WELSAVO_OTDR_File.UploadSizeInBytes, True)>
    <InlineData(&H55, WELSAVO_OTDR_File.UploadSizeInBytes, False)>
    <InlineData(&HAA, WELSAVO_OTDR_File.UploadSizeInBytes - 1, False)>
    Public Sub OtdrUploadNeedsTheValidFlagAndTheFullSize(flag As Integer, size As Integer, expected As Boolean)
        Dim data = BriveDexUploads.OtdrUpload()
        data(0) = CByte(flag)
        ReDim Preserve data(size - 1)
        Assert.Equal(expected, WELSAVO_OTDR_File.LooksLikeOTDRFile(data))
        Assert.Equal(expected, New WELSAVO_OTDR_File().Parse(data))
    End Sub

    <Theory>
    <InlineData(True, True)>
    <InlineData(False, False)>
    Public Sub OptionalBlocksAreReadOnlyBehindTheirMagic(thresholds As Boolean, events As Boolean)
        Dim upload As New WELSAVO_OTDR_File
        Assert.True(upload.Parse(BriveDexUploads.OtdrUpload(thresholds, events)))
        Assert.Equal(thresholds, upload.HasThresholds)
        Assert.Equal(If(thresholds, 0.35, 0), upload.ThresholdSpliceLoss, 3)
        Assert.Equal(If(thresholds, 3.0, 0), upload.ThresholdLinkLoss, 3)
        ' Four labelled slots of twenty; the empty ones are skipped.
        Assert.Equal(events, upload.HasEvents)
        Assert.Equal(If(events, 4, 0), upload.Events.Count)
        ' The trace and the trailer start wherever the blocks before them ended.
        Assert.Equal(30000, CInt(upload.TraceData(0)))
        Assert.Equal(2, upload.TrailerVersion)
    End Sub

    <Theory>
    <InlineData(3, 2, True, 8000, 0.5, 1.475)>   ' 0xF002 gives IOR, count and resolution: an unlisted range does not matter.
    <InlineData(4, 1, True, 8000, 0.5, 1.475)>   ' 0xF001 gives the IOR; the table 0.5 m, the count is detected.
    <InlineData(4, 0, True, 8000, 0.5, 1.468)>   ' No trailer: the default IOR.
    <InlineData(2, 0, True, 4872, 0.5, 1.468)>   ' 2 km: the detected 8000 is capped at 4872.
    <InlineData(3, 1, False, 0, 0.0, 1.475)>     ' An unlisted range without 0xF002 fails.
    Public Sub GeometryComesFromTheTrailerOrTheRangeTable(range As Integer, trailer As Integer, ok As Boolean, points As Integer, resolution As Double, ior As Double)
        Dim upload As New WELSAVO_OTDR_File
        Assert.Equal(ok, upload.Parse(BriveDexUploads.OtdrUpload(trailer:=trailer, range:=range)))
        Assert.Equal(trailer > 0, upload.HasTrailer)
        Assert.Equal(points, upload.NumDataPoints)
        Assert.Equal(resolution, upload.ResolutionMetersPerPoint, 6)
        Assert.Equal(ior, upload.IOR, 6)
        Assert.Equal(points * resolution * 1.499 / ior, upload.AcquiredSpanInMeters(), 1)
    End Sub

    <Theory>
    <InlineData(0, WELSAVO_PM_File.UploadSizeInBytes, True)>
    <InlineData(16, WELSAVO_PM_File.UploadSizeInBytes, True)>  ' the last offset searched
    <InlineData(17, WELSAVO_PM_File.UploadSizeInBytes, False)>
    <InlineData(0, 61, False)>                                  ' the 62-byte record cut short
    Public Sub PmRecordFollowsItsMagicWithinTheFirst16Bytes(offset As Integer, size As Integer, ok As Boolean)
        Dim data = BriveDexUploads.PmUpload(offset)
        ReDim Preserve data(size - 1)
        Assert.Equal(ok, WELSAVO_PM_File.LooksLikePMFile(data))
        Dim pm As New WELSAVO_PM_File
        Assert.Equal(ok, pm.Parse(data))
        ' The name starts after the magic's 16-byte field, not inside it.
        Assert.Equal(If(ok, "Patch 7", ""), pm.Name)
    End Sub

End Class
