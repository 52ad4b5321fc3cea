Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The header editor, the threshold editor and the Edit menu, run through frmMain's default
''' instance as the program reaches them, on .sor files made from the BriveDex sample upload. Test
''' standards and trend limits are kept only in a file's TREND block, so most traces here are given
''' one.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' Writes the sample trace (splice 0.3 dB, connector 0.5 dB, end) into a new folder, with a
    ''' TREND block allowing splices up to 0.3 dB when trend is True.
    ''' </summary>
    Private Shared Function Sample(folder As String, name As String, Optional trend As Boolean = True) As String
        Dim path = BriveDexUploads.WriteSor(folder, name, BriveDexUploads.OtdrUpload())
        If trend Then
            Dim t As New OTDR_Trace_Class(path)
            t.Load()
            t.TelcordiaFile.CustomTrendBlock.Data = New Byte(147) {}
            t.TrendData.TrendFile = True
            t.TrendData.SpliceLossEnabled = True
            t.TrendData.SpliceLossMax = 0.3
            t.Save()
        End If
        Return path
    End Function

    Private Shared Function Reopen(path As String) As OTDR_Trace_Class
        Dim t As New OTDR_Trace_Class(path)
        Assert.True(t.Load())
        Return t
    End Function

    Private Shared Function OpenPrimary(path As String) As frmMain
        Dim form = Main()
        form.ClearTraces()
        Assert.True(form.LoadTelcordiaTraceFromPath(path))
        Return form
    End Function

    <Fact>
    Public Sub HeaderEditorSaveWritesThePrimaryTracesHeader()
        Dim path = Sample(BriveDexUploads.NewFolder(), "a.sor", False)
        Dim form = OpenPrimary(path)
        Dim editor As New Form_TelcordiaHeaderEditor
        editor.Show()
        Dim box = Function(name As String) editor.Controls(name)
        Assert.Equal("Fiber 12", box("txtFiberID").Text)
        box("txtOperator").Text = "Ann"
        box("txtCableId").Text = "CAB-1"
        box("txtLocationFrom").Text = "Site A"
        box("txtCompany").Text = "FibreCo"
        CType(box("btnSaveChanges"), Button).PerformClick()

        Assert.Equal("Ann", form.OTDR.Graph.PrimaryTrace.Header.OperatorName)
        Dim h = Reopen(path).Header
        Assert.Equal({"Ann", "CAB-1", "Site A", "FibreCo", "Fiber 12"}, {h.OperatorName, h.CableID, h.LocationFrom, h.Company, h.FiberID})
    End Sub

    ''' <summary>
    ''' Mass applies go through SaveHeader: another file takes the shared fields but keeps its own
    ''' cable and fiber IDs, which only the primary trace's file gets.
    ''' </summary>
    <Fact>
    Public Sub HeaderSavedToAnotherFileKeepsItsCableAndFiberIds()
        Dim folder = BriveDexUploads.NewFolder()
        Dim primary = Sample(folder, "a.sor", False)
        Dim other = Sample(folder, "b.sor", False)
        OpenPrimary(primary)
        Dim editor As New Form_TelcordiaHeaderEditor
        editor.Show()
        editor.Controls("txtOperator").Text = "Bob"
        editor.Controls("txtCableId").Text = "CAB-2"
        editor.Controls("txtFiberID").Text = "Fiber 99"
        editor.SaveHeader(other)
        editor.Close()

        Dim h = Reopen(other).Header
        Assert.Equal({"Bob", "", "Fiber 12"}, {h.OperatorName, h.CableID, h.FiberID})
    End Sub

    <Fact>
    Public Sub ThresholdEditorApplyToDirectoryWritesEveryListedFileAndThePassColumnFollows()
        Dim folder = BriveDexUploads.NewFolder()
        Dim a = Sample(folder, "a.sor")
        Dim b = Sample(folder, "b.sor")
        Dim form = OpenPrimary(a)
        Dim list = CType(form.Controls.Find("ListView_FileList", True).Single(), ListView)
        list.Items.Clear()
        form.FileList_AddNewEntry(a)
        form.FileList_AddNewEntry(b)
        Dim passColumn = Function() list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(5).Text).ToArray()
        Assert.Equal({"Pass", "Pass"}, passColumn())

        Dim editor As New Form_Threshold_Editor
        editor.Show()
        editor.Controls.Find("TextBox_SpliceLoss", True).Single().Text = "0.05"
        CType(editor.Controls("Button_ApplyToDirectory"), Button).PerformClick()

        Assert.Equal({"Fail", "Fail"}, passColumn())
        Assert.Equal(0.05, Reopen(b).TrendData.SpliceLossMax, 3)
        Assert.True(Reopen(b).TrendData.SpliceLossEnabled)
    End Sub

    ''' <summary>
    ''' A file with no TREND block keeps custom limits in its own thresholds, which Save writes.
    ''' </summary>
    <Fact>
    Public Sub ThresholdEditorSaveWritesCustomLimitsIntoAFileWithoutTrend()
        Dim path = Sample(BriveDexUploads.NewFolder(), "a.sor", False)
        OpenPrimary(path)
        Dim editor As New Form_Threshold_Editor
        editor.Show()
        editor.Controls.Find("TextBox_SpliceLoss", True).Single().Text = "0.05"
        ' The sample's system ORL limit is 0.00, below the 14.5 the editor accepts.
        CType(editor.Controls.Find("CheckBox_SystemORL", True).Single(), CheckBox).Checked = False
        CType(editor.Controls.Find("Button_Save", True).Single(), Button).PerformClick()

        Assert.Equal(0.05, Reopen(path).Thresholds.SpliceLoss.Value, 3)
    End Sub

    <Fact>
    Public Sub EditMenuSetsLaunchReceiveAndStandardOnThePrimaryTrace()
        Dim path = Sample(BriveDexUploads.NewFolder(), "a.sor")
        Dim form = OpenPrimary(path)
        form.Menu_Edit_SetLaunchReceive_Primary_Click(Nothing, EventArgs.Empty)
        form.SetTestStandard_PrimaryTrace(frmMain.STANDARD_10G_E_SM)

        Dim t = Reopen(path)
        Dim spans = t.Events.Collection.Cast(Of OTDR_Event_Class).Where(Function(e) e.Flags.Span).ToList()
        Assert.Equal({True, False, False}, spans.Select(Function(e) e.Flags.Launch))
        Assert.Equal({False, False, True}, spans.Select(Function(e) e.Flags.Receive))
        Assert.Equal("10G-E SM", t.TestStandard.Name)
        Assert.Equal(path, form.OTDR.Graph.PrimaryTrace.FilePath)
    End Sub

    ''' <summary>
    ''' Only spans qualify: the launch needs a span after it and must start before the receive; the
    ''' receive may not be the first span and must end after the launch starts.
    ''' </summary>
    <Fact>
    Public Sub OnlySpansMayBecomeLaunchOrReceive()
        Dim form = OpenPrimary(Sample(BriveDexUploads.NewFolder(), "a.sor", False))
        Dim events = form.OTDR.Graph.PrimaryTrace.Events.Collection.Cast(Of OTDR_Event_Class).ToList()
        Dim spans = events.Where(Function(e) e.Flags.Span).ToList()
        Dim point = events.First(Function(e) Not e.Flags.Span)

        Assert.Equal({True, True, False}, spans.Select(Function(e) form.canThisEventBeSetAsLaunch(e)))
        Assert.Equal({False, True, True}, spans.Select(Function(e) form.canThisEventBeSetAsReceive(e)))
        Assert.False(form.canThisEventBeSetAsLaunch(point))
        Assert.False(form.canThisEventBeSetAsReceive(point))

        spans(1).Flags.Receive = True
        Assert.Equal({True, False, False}, spans.Select(Function(e) form.canThisEventBeSetAsLaunch(e)))
        spans(1).Flags.Receive = False
        spans(2).Flags.Launch = True
        Assert.Equal({False, False, True}, spans.Select(Function(e) form.canThisEventBeSetAsReceive(e)))
    End Sub

    ''' <summary>
    ''' A standard's budget is length x dB/km plus its connector and splice limits for each such
    ''' event, unless it gives a fixed link loss at the trace's wavelength, which then wins.
    ''' </summary>
    <Fact>
    Public Sub StandardBudgetIsLengthTimesAttenuationPlusConnectorsAndSplicesUnlessLinkLossIsFixed()
        Main.Refresh()
        Dim t = Reopen(Sample(BriveDexUploads.NewFolder(), "a.sor", False))
        t.TestStandard = New frmMain.TestStandardClass(frmMain.STANDARD_ANSI_TIA_568_3_E_2022)
        t.DeterminePassFail()
        Assert.True(t.Link.Length > 3)
        Assert.Equal(t.Link.Length * 0.4 + 1 * 0.75 + 1 * 0.3, t.Thresholds.CalculatedLossBudget, 6)

        t.TestStandard.maxSpliceLoss.Enabled = False
        t.DeterminePassFail()
        Assert.Equal(t.Link.Length * 0.4 + 0.75, t.Thresholds.CalculatedLossBudget, 6)

        t.TestStandard = New frmMain.TestStandardClass(frmMain.STANDARD_10G_E_SM)
        t.DeterminePassFail()
        Assert.Equal(11.0, t.Thresholds.CalculatedLossBudget, 6)
    End Sub

End Class
