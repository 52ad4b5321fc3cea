Imports System.IO
Imports System.Reflection

''' <summary>
''' The Event Table sub-tab, pass/fail and the two Features analyses, run on .sor files that
''' BriveDex makes from test uploads, through frmMain's default instance as the program uses it.
''' </summary>
Public Class EventTests

    ''' <summary>The default instances that the program's own code uses.</summary>
    Private Shared ReadOnly Property AddForm As frmAddEvent
        Get
            Return IxlaTra.My.MyProject.Forms.frmAddEvent
        End Get
    End Property


    ''' <summary>Shows the main form once and leaves it with no trace loaded.</summary>
    Private Shared Sub StartMain()
        Main.ClearTraces()
    End Sub

    Private Shared Sub Run(method As String)
        GetType(frmMain).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, Nothing)
    End Sub

    ''' <summary>Selects the table row of the point event at index (rows follow the collection).</summary>
    Private Shared Sub SelectRow(index As Integer, Optional span As Boolean = False)
        Dim row = 0
        For Each ev As OTDR_Event_Class In Main.OTDR.Graph.PrimaryTrace.Events.Collection
            If ev.Flags.Span = span AndAlso If(span, ev.SpanEndIndex, ev.Index) = index Then Exit For
            row += 1
        Next
        Main.ListView_EventList.SelectedItems.Clear()
        Main.ListView_EventList.Items(row).Selected = True
    End Sub

    ''' <summary>The point events of the file as it is on disk: "index:code".</summary>
    Private Shared Function OnDisk(p As String) As String()
        Dim t As New OTDR_Trace_Class(p)
        t.Load()
        Dim found As New List(Of String)
        For Each ev As OTDR_Event_Class In t.Events.Collection
            If ev.Flags.Span Then
                If ev.Flags.Launch Then found.Add("launch:" & ev.SpanEndIndex)
                If ev.Flags.Receive Then found.Add("receive:" & ev.SpanEndIndex)
            Else
                found.Add(ev.Index & If(ev.Flags.EOF, ":E", If(ev.Flags.Reflective, ":R", ":S")))
            End If
        Next
        Return found.ToArray()
    End Function

    <Fact>
    Public Sub EventTableButtonsMoveTheCursorAndRewriteTheSor()
        StartMain()
        Dim p = BriveDexUploads.WriteSor(BriveDexUploads.NewFolder(), "fiber12_1550.sor", BriveDexUploads.OtdrUpload())
        Assert.True(Main.LoadTelcordiaTraceFromPath(p))
        Dim graph = Main.OTDR.Graph
        Main.TabControl2.SelectedTab = Main.Tab_EventTable

        ' A row moves the active cursor to its event.
        SelectRow(4000)
        Assert.Equal(4000, CInt(graph.ActiveCursorIndex))

        ' Add Event at the active cursor: the form gets its distance and unit, and the splice lands
        ' between the two events it lies between, in the file and in the reloaded table.
        graph.Cursors(0).Active = True
        Main.MoveToIndex(3000)
        graph.Handles_Cursor_Moved()
        Run("AddNewEvent")
        Assert.Equal("Km", AddForm.lblUnit.Text)
        Assert.Equal(graph.Cursors(0).Distance, CDbl(AddForm.Location.Text), 4)
        AddForm.cboType.SelectedIndex = EventTypes.SPLICE
        AddForm.btnOK.PerformClick()
        Assert.Equal({"2000:S", "3000:S", "4000:R", "6000:E"}, OnDisk(p))
        Assert.Equal(8, Main.ListView_EventList.Items.Count)

        SelectRow(3000)
        Run("RemoveEvent")
        Assert.Equal({"2000:S", "4000:R", "6000:E"}, OnDisk(p))

        SelectRow(4000)
        Assert.True(Main.Button_SetEventAsEOF.Enabled)
        Run("SetEventAsEOF")
        Assert.Equal({"2000:S", "4000:E", "6000:R"}, OnDisk(p))
        SelectRow(4000)
        Assert.Equal(IxlaTra.My.Resources.str_Clear_End, Main.Button_SetEventAsEOF.Text)
        Run("SetEventAsEOF")
        Assert.Equal({"2000:S", "4000:R", "6000:R"}, OnDisk(p))

        ' The first span may be the launch; setting it again from the menu clears it.
        SelectRow(2000, span:=True)
        Assert.True(Main.Button_EventSetLaunch.Enabled)
        Run("SetEventAsLaunch")
        Assert.Equal("launch:2000", OnDisk(p)(0))
        SelectRow(2000, span:=True)
        Assert.Equal(IxlaTra.My.Resources.str_Clear_Launch, Main.SetLaunch_ToolStripMenuItem.Text)
        Run("SetEventAsLaunch")
        Assert.DoesNotContain("launch:2000", OnDisk(p))
        Main.ClearTraces()
    End Sub

    <Fact>
    Public Sub ReceiveIsAnySpanButTheFirstAndEndsTheFibreAtTheEventBeforeIt()
        StartMain()
        Dim p = BriveDexUploads.WriteSor(BriveDexUploads.NewFolder(), "f.sor", BriveDexUploads.OtdrUpload())
        Main.LoadTelcordiaTraceFromPath(p)
        Main.TabControl2.SelectedTab = Main.Tab_EventTable

        SelectRow(2000, span:=True)
        Assert.False(Main.Button_EventSetReceive.Enabled)
        SelectRow(6000, span:=True)
        Assert.True(Main.Button_EventSetReceive.Enabled)
        Run("SetEventAsReceive")
        Assert.Equal({"2000:S", "4000:E", "receive:6000", "6000:R"}, OnDisk(p))

        ' Cleared, the end goes to the event after the span.
        SelectRow(6000, span:=True)
        Assert.Equal(IxlaTra.My.Resources.str_Clear_Receive, Main.Button_EventSetReceive.Text)
        Run("SetEventAsReceive")
        Assert.Equal({"2000:S", "4000:R", "6000:E"}, OnDisk(p))
        Main.ClearTraces()
    End Sub

    <Fact>
    Public Sub RecalculateEventLossTakesTheLossFromTheTraceAndSavesIt()
        StartMain()
        ' Reversed, the file says 0.3 dB at 4000 where the trace steps down 0.5 dB.
        Dim p = BriveDexUploads.WriteSor(BriveDexUploads.NewFolder(), "f.sor", BriveDexUploads.OtdrUpload(reversed:=True))
        IxlaTra.My.MySettings.Default.LossMode = "2Point"
        Main.LoadTelcordiaTraceFromPath(p)
        SelectRow(4000)
        GetType(frmMain).GetMethod("RecalculateEventLoss_ToolStripMenuItem_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Nothing, EventArgs.Empty})
        Dim t As New OTDR_Trace_Class(p)
        t.Load()
        Assert.Equal(0.5, t.Events.Collection("4000").Loss, 2)
        Main.ClearTraces()
    End Sub

    <Fact>
    Public Sub PassFailTakesTheTestStandardThenTrendDataThenTheFilesThresholds()
        Dim t As New OTDR_Trace_Class(BriveDexUploads.WriteSor(BriveDexUploads.NewFolder(), "f.sor", BriveDexUploads.OtdrUpload()))
        t.Load()
        ' The file's own thresholds: .sor keeps one loss threshold (0.35 dB), which the connector
        ' (0.5 dB) also answers to, so the sample fails on its connector.
        t.DeterminePassFail()
        Assert.False(t.Pass)
        Assert.Contains("0.500", t.FailReason)
        Assert.Contains("0.350", t.FailReason)

        ' Trend data replaces the thresholds.
        t.TrendData.TrendFile = True
        t.TrendData.ConnectorLossEnabled = True
        t.TrendData.ConnectorLossMax = 0.6
        t.DeterminePassFail()
        Assert.True(t.Pass)
        t.TrendData.SpliceLossEnabled = True
        t.TrendData.SpliceLossMax = 0.2
        t.DeterminePassFail()
        Assert.False(t.Pass)
        Assert.Contains("0.300", t.FailReason)

        ' A test standard replaces both.
        t.TestStandard = New frmMain.TestStandardClass
        t.TestStandard.maxSpliceLoss.SetAndEnable(0.5)
        t.TestStandard.maxConnectorLoss.SetAndEnable(0.75)
        t.DeterminePassFail()
        Assert.True(t.Pass)
        t.TestStandard.maxLength.SetAndEnable(1)
        t.DeterminePassFail()
        Assert.False(t.Pass)
        Assert.Contains("Length of 3.05", t.FailReason)
    End Sub

    <Fact>
    Public Sub MacrobendFlagsSplicesThatLoseMoreThanAQuarterDbMoreAtTheLongerWavelength()
        StartMain()
        Dim folder = BriveDexUploads.NewFolder()
        Dim p1310 = BriveDexUploads.WriteSor(folder, "f_1310.sor", BriveDexUploads.OtdrUpload(frequency:=22885, spliceLoss:=50))
        Dim msg As String = Nothing

        ' 0.30 against 0.05 is exactly 0.25 more: not a bend.
        For Each c In {({300, 0}), ({400, 1})}
            Main.ClearTraces()
            Dim p1550 = BriveDexUploads.WriteSor(folder, "f_1550_" & c(0) & ".sor", BriveDexUploads.OtdrUpload(spliceLoss:=c(0)))
            Main.LoadTelcordiaTraceFromPath(p1550)
            Main.LoadTelcordiaTraceFromPath(p1310)
            Assert.True(Macrobend_Analysis.Analyze(msg))
            Assert.Equal(If(c(1) = 0, IxlaTra.My.Resources.str_No_macro_bends_found, IxlaTra.My.Resources.str_One_macro_bend_found), msg)
            Dim t As New OTDR_Trace_Class(p1550)
            t.Load()
            Assert.Equal(c(1) = 1, t.Events.Collection("2000").Flags.Macro)
        Next

        ' Two traces at one wavelength do not fit.
        Main.ClearTraces()
        Main.LoadTelcordiaTraceFromPath(Path.Combine(folder, "f_1550_300.sor"))
        Main.LoadTelcordiaTraceFromPath(Path.Combine(folder, "f_1550_400.sor"))
        Assert.False(Macrobend_Analysis.Analyze(msg))
        Assert.Equal(IxlaTra.My.Resources.str_The_loaded_traces_do_not_have_the_same_wavelength__macro, msg)
        Main.ClearTraces()
    End Sub

    <Fact>
    Public Sub BidirectionalAveragesTheLossesOfEventsThatMatchOnceTheSecondTraceIsReversed()
        StartMain()
        Dim folder = BriveDexUploads.NewFolder()
        Dim a = BriveDexUploads.WriteSor(folder, "a.sor", BriveDexUploads.OtdrUpload())
        Dim b = BriveDexUploads.WriteSor(folder, "b.sor", BriveDexUploads.OtdrUpload(spliceLoss:=100, reversed:=True))
        Main.LoadTelcordiaTraceFromPath(a)
        Main.LoadTelcordiaTraceFromPath(b)

        ' The save dialog is answered with its own proposal.
        Dim answer As New System.Windows.Forms.Timer With {.Interval = 500}
        AddHandler answer.Tick, Sub()
                                    For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                        For Each btn In FindButtons(f)
                                            If btn.Text = "Save" Then answer.Stop() : btn.PerformClick() : Return
                                        Next
                                    Next
                                End Sub
        answer.Start()
        Dim err As String = Nothing
        Assert.True(Bidirectional_Analysis.Analyze(err))
        answer.Stop()

        ' The splice (A 0.3 dB, B 0.1 dB) and the connector (0.5 dB both ways) are averaged.
        Dim t As New OTDR_Trace_Class(Path.Combine(folder, "BiDi - [a] + [b].sor"))
        Assert.True(t.Load())
        Assert.Equal(0.2, t.Events.Collection("2000").Loss, 3)
        Assert.Equal(0.5, t.Events.Collection("4000").Loss, 3)

        ' A trace of another wavelength does not fit.
        Main.ClearTraces()
        Main.LoadTelcordiaTraceFromPath(BriveDexUploads.WriteSor(folder, "c.sor", BriveDexUploads.OtdrUpload(frequency:=22885)))
        Main.LoadTelcordiaTraceFromPath(a)
        Assert.False(Bidirectional_Analysis.Analyze(err))
        Assert.Equal(IxlaTra.My.Resources.str_The_loaded_traces_do_not_have_the_same_wavelength, err)
        Main.ClearTraces()
    End Sub

    Private Shared Iterator Function FindButtons(c As System.Windows.Forms.Control) As IEnumerable(Of System.Windows.Forms.Button)
        For Each child As System.Windows.Forms.Control In c.Controls
            If TypeOf child Is System.Windows.Forms.Button Then Yield CType(child, System.Windows.Forms.Button)
            For Each b In FindButtons(child)
                Yield b
            Next
        Next
    End Function

End Class
