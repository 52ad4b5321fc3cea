' Lets the user view and edit the limits used to judge OTDR traces, either by picking a named test
' standard or by entering custom values, and saves them to one or more trace files. Init fills the
' check boxes and text boxes from the chosen standard or from the primary trace's stored
' thresholds. Verify_Generic range-checks each enabled box, and ApplyToTrace copies the form's
' state onto a trace and saves it. The three action buttons differ only in which traces they pass
' to ApplyToTrace and how the main form is refreshed afterward. The programmaticInput flag
' separates the form's own writes from user edits, which otherwise force the preset combo to
' Custom.
Imports System.IO

Public Class Form_Threshold_Editor

    Private Standard As frmMain.TestStandardClass

    Private SpliceLoss As String
    Private ConnectorLoss As String
    Private Reflectance As String
    Private Attenuation As String
    Private SystemORL As String
    Private IntegratedORL As String
    Private LinkLoss As String
    Private LinkLength As String
    Private EOF As String

    ''' <summary>
    ''' While True, the TextChanged, CheckedChanged and SelectedValueChanged handlers return at
    ''' once. Init sets it so its own writes don't switch the preset to Custom.
    ''' </summary>
    Private programmaticInput As Boolean = False

    ''' <summary>
    ''' Resets every limit to unchecked, empty and disabled, and selects Custom. Init relies on this
    ''' so that any limit the chosen source doesn't set shows as off, such as reflectance under a
    ''' standard.
    ''' </summary>
    Private Sub Clear()

        TextBox_SpliceLoss.Enabled = False
        TextBox_ConnectorLoss.Enabled = False
        TextBox_Reflectance.Enabled = False
        TextBox_SpanAtt.Enabled = False
        TextBox_Attenuation.Enabled = False
        TextBox_LinkLength.Enabled = False
        TextBox_LinkLoss.Enabled = False
        TextBox_SystemORL.Enabled = False

        CheckBox_SpliceLoss.Checked = False
        CheckBox_ConnectorLoss.Checked = False
        CheckBox_Reflectance.Checked = False
        CheckBox_SpanAtt.Checked = False
        CheckBox_Attenuation.Checked = False
        CheckBox_LinkLength.Checked = False
        CheckBox_LinkLoss.Checked = False
        CheckBox_SystemORL.Checked = False
        CheckBox_EOF.Checked = False

        TextBox_SpliceLoss.Text = ""
        TextBox_ConnectorLoss.Text = ""
        TextBox_Reflectance.Text = ""
        TextBox_SpanAtt.Text = ""
        TextBox_Attenuation.Text = ""
        TextBox_LinkLength.Text = ""
        TextBox_LinkLoss.Text = ""
        TextBox_SystemORL.Text = ""

        ComboBox_Presets.SelectedItem = "Custom"

    End Sub

    ''' <summary>
    ''' Rebuilds the whole form from one of two sources: a test standard when Standard is not
    ''' Nothing, otherwise the thresholds stored with the primary trace. It always starts from
    ''' Clear, so it never merges with what was already on screen.
    ''' </summary>
    Private Sub Init(Thresholds As OTDR_Trace_Class.OTDR_Trace_Thresholds, Standard As frmMain.TestStandardClass)

        ' This is set before Clear because Clear unchecks boxes and empties texts, and each of
        ' those raises a handler. Init also runs from ComboBox_Presets_SelectionChangeCommitted,
        ' which takes only the user's own choice, so selecting Standard.Name below does not
        ' re-enter Init.
        programmaticInput = True

        Clear()

        ' When a standard is given, the combo shows its name and its limits replace whatever the
        ' trace file holds. Reflectance, system ORL and span attenuation are not set from a
        ' standard, so they stay cleared.
        If Standard IsNot Nothing Then 'Standard preset set - override trace file settings

            ComboBox_Presets.SelectedItem = Standard.Name

            ' Attenuation and link-loss limits depend on the primary trace's wavelength, compared
            ' exactly in picometres: 850000 pm is 850 nm, so a trace at 1550000 pm picks up the
            ' 1550 limits. A wavelength matching none of the six values leaves both limits
            ' cleared.
            If frmMain.OTDR.Graph.PrimaryTrace.WavelengthInPicometers = 850000 Then
                If Standard.maxAttenuationAt850.Enabled Then
                    CheckBox_Attenuation.Checked = True
                    TextBox_Attenuation.Enabled = True
                    TextBox_Attenuation.Text = Standard.maxAttenuationAt850.Value.ToString("f2")
                End If
                If Standard.maxLinkLossAt850.Enabled Then
                    CheckBox_LinkLoss.Checked = True
                    TextBox_LinkLoss.Enabled = True
                    TextBox_LinkLoss.Text = Standard.maxLinkLossAt850.Value.ToString("f2")
                End If
            End If

            If frmMain.OTDR.Graph.PrimaryTrace.WavelengthInPicometers = 1300000 Then
                If Standard.maxAttenuationAt1300.Enabled Then
                    CheckBox_Attenuation.Checked = True
                    TextBox_Attenuation.Enabled = True
                    TextBox_Attenuation.Text = Standard.maxAttenuationAt1300.Value.ToString("f2")
                End If
                If Standard.maxLinkLossAt1300.Enabled Then
                    CheckBox_LinkLoss.Checked = True
                    TextBox_LinkLoss.Enabled = True
                    TextBox_LinkLoss.Text = Standard.maxLinkLossAt1300.Value.ToString("f2")
                End If
            End If

            If frmMain.OTDR.Graph.PrimaryTrace.WavelengthInPicometers = 1310000 Then
                If Standard.maxAttenuationAt1310.Enabled Then
                    CheckBox_Attenuation.Checked = True
                    TextBox_Attenuation.Enabled = True
                    TextBox_Attenuation.Text = Standard.maxAttenuationAt1310.Value.ToString("f2")
                End If
                If Standard.maxLinkLossAt1310.Enabled Then
                    CheckBox_LinkLoss.Checked = True
                    TextBox_LinkLoss.Enabled = True
                    TextBox_LinkLoss.Text = Standard.maxLinkLossAt1310.Value.ToString("f2")
                End If
            End If

            If frmMain.OTDR.Graph.PrimaryTrace.WavelengthInPicometers = 1490000 Then
                If Standard.maxAttenuationAt1490.Enabled Then
                    CheckBox_Attenuation.Checked = True
                    TextBox_Attenuation.Enabled = True
                    TextBox_Attenuation.Text = Standard.maxAttenuationAt1490.Value.ToString("f2")
                End If
                If Standard.maxLinkLossAt1490.Enabled Then
                    CheckBox_LinkLoss.Checked = True
                    TextBox_LinkLoss.Enabled = True
                    TextBox_LinkLoss.Text = Standard.maxLinkLossAt1490.Value.ToString("f2")
                End If
            End If

            If frmMain.OTDR.Graph.PrimaryTrace.WavelengthInPicometers = 1550000 Then
                If Standard.maxAttenuationAt1550.Enabled Then
                    CheckBox_Attenuation.Checked = True
                    TextBox_Attenuation.Enabled = True
                    TextBox_Attenuation.Text = Standard.maxAttenuationAt1550.Value.ToString("f2")
                End If
                If Standard.maxLinkLossAt1550.Enabled Then
                    CheckBox_LinkLoss.Checked = True
                    TextBox_LinkLoss.Enabled = True
                    TextBox_LinkLoss.Text = Standard.maxLinkLossAt1550.Value.ToString("f2")
                End If
            End If

            If frmMain.OTDR.Graph.PrimaryTrace.WavelengthInPicometers = 1625000 Then
                If Standard.maxAttenuationAt1625.Enabled Then
                    CheckBox_Attenuation.Checked = True
                    TextBox_Attenuation.Enabled = True
                    TextBox_Attenuation.Text = Standard.maxAttenuationAt1625.Value.ToString("f2")
                End If
                If Standard.maxLinkLossAt1625.Enabled Then
                    CheckBox_LinkLoss.Checked = True
                    TextBox_LinkLoss.Enabled = True
                    TextBox_LinkLoss.Text = Standard.maxLinkLossAt1625.Value.ToString("f2")
                End If
            End If

            ' Splice, connector and length limits from the standard apply at any wavelength.
            If Standard.maxSpliceLoss.Enabled Then
                CheckBox_SpliceLoss.Checked = True
                TextBox_SpliceLoss.Enabled = True
                TextBox_SpliceLoss.Text = Standard.maxSpliceLoss.Value.ToString("f2")
            End If

            If Standard.maxConnectorLoss.Enabled Then
                CheckBox_ConnectorLoss.Checked = True
                TextBox_ConnectorLoss.Enabled = True
                TextBox_ConnectorLoss.Text = Standard.maxConnectorLoss.Value.ToString("f2")
            End If

            If Standard.maxLength.Enabled Then
                CheckBox_LinkLength.Checked = True
                TextBox_LinkLength.Enabled = True
                TextBox_LinkLength.Text = Standard.maxLength.Value.ToString("f2")
            End If

            ' EOF is never taken from the standard; it comes from the trace's own thresholds in
            ' every branch. It shows as checked only when both Enabled and Valid are set, and its
            ' value goes into the label.
            CheckBox_EOF.Checked = (Thresholds.EOF.Enabled And Thresholds.EOF.Valid)
            Label_EOF_Thresh.Text = "End of Fiber Loss > " + Thresholds.EOF.Value.ToString("f2")

        Else 'Standard preset not set - populate from trace file
            ' Trend files keep most of their limits in TrendData, so those are read from there;
            ' only reflectance and EOF come from Thresholds. Each limit is filled and switched on
            ' only when its Enabled flag is set, so disabled ones keep the empty text left by
            ' Clear.
            If frmMain.OTDR.Graph.PrimaryTrace.TrendData.TrendFile Then

                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.SpliceLossEnabled Then
                    TextBox_SpliceLoss.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.SpliceLossMax.ToString("f2")
                    TextBox_SpliceLoss.Enabled = True
                    CheckBox_SpliceLoss.Checked = True
                End If
                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.ConnectorLossEnabled Then
                    TextBox_ConnectorLoss.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.ConnectorLossMax.ToString("f2")
                    TextBox_ConnectorLoss.Enabled = True
                    CheckBox_ConnectorLoss.Checked = True
                End If
                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.SpanAttenuationThresholdEnabled Then
                    TextBox_SpanAtt.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.SpanAttenuationThreshold.ToString("f2")
                    TextBox_SpanAtt.Enabled = True
                    CheckBox_SpanAtt.Checked = True
                End If
                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.LengthEnabled Then
                    TextBox_LinkLength.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.LengthMax.ToString("f2")
                    TextBox_LinkLength.Enabled = True
                    CheckBox_LinkLength.Checked = True
                End If
                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.LinkLossEnabled Then
                    TextBox_LinkLoss.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.LinkLossMax.ToString("f2")
                    TextBox_LinkLoss.Enabled = True
                    CheckBox_LinkLoss.Checked = True
                End If
                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.AttenuationEnabled Then
                    TextBox_Attenuation.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.AttenuationMax.ToString("f2")
                    TextBox_Attenuation.Enabled = True
                    CheckBox_Attenuation.Checked = True
                End If
                If frmMain.OTDR.Graph.PrimaryTrace.TrendData.SystemORLEnabled Then
                    TextBox_SystemORL.Text = frmMain.OTDR.Graph.PrimaryTrace.TrendData.SystemORLMax.ToString("f2")
                    TextBox_SystemORL.Enabled = True
                    CheckBox_SystemORL.Checked = True
                End If

                If Thresholds.Reflectance.Enabled Then
                    TextBox_Reflectance.Text = Thresholds.Reflectance.Value.ToString("f2")
                    TextBox_Reflectance.Enabled = True
                    CheckBox_Reflectance.Checked = True
                End If

                CheckBox_EOF.Checked = (Thresholds.EOF.Enabled And Thresholds.EOF.Valid)
                Label_EOF_Thresh.Text = "End of Fiber Loss > " + Thresholds.EOF.Value.ToString("f2")

            Else

                ' For other files the five values are written even when the limit is off, so a
                ' disabled box still shows the stored number greyed out. Span attenuation,
                ' attenuation and link length are not filled here and stay empty and off.
                TextBox_SpliceLoss.Text = Thresholds.SpliceLoss.Value.ToString("f2")
                TextBox_ConnectorLoss.Text = Thresholds.ConnectorLoss.Value.ToString("f2")
                TextBox_Reflectance.Text = Thresholds.Reflectance.Value.ToString("f2")
                TextBox_SystemORL.Text = Thresholds.SystemORL.Value.ToString("f2")
                TextBox_LinkLoss.Text = Thresholds.LinkLoss.Value.ToString("f2")
                Label_EOF_Thresh.Text = "End of Fiber Loss > " + Thresholds.EOF.Value.ToString("f2")

                ' A limit counts as on only when it is both Enabled and Valid. The check box and
                ' text box are set from the same expression to keep them in step, a job the muted
                ' checkbox handlers would otherwise do.
                CheckBox_SpliceLoss.Checked = Thresholds.SpliceLoss.Enabled And Thresholds.SpliceLoss.Valid
                TextBox_SpliceLoss.Enabled = Thresholds.SpliceLoss.Enabled And Thresholds.SpliceLoss.Valid
                CheckBox_ConnectorLoss.Checked = Thresholds.ConnectorLoss.Enabled And Thresholds.ConnectorLoss.Valid
                TextBox_ConnectorLoss.Enabled = Thresholds.ConnectorLoss.Enabled And Thresholds.ConnectorLoss.Valid
                CheckBox_Reflectance.Checked = Thresholds.Reflectance.Enabled And Thresholds.Reflectance.Valid
                TextBox_Reflectance.Enabled = Thresholds.Reflectance.Enabled And Thresholds.Reflectance.Valid
                CheckBox_SystemORL.Checked = Thresholds.SystemORL.Enabled And Thresholds.SystemORL.Valid
                TextBox_SystemORL.Enabled = Thresholds.SystemORL.Enabled And Thresholds.SystemORL.Valid
                CheckBox_LinkLoss.Checked = Thresholds.LinkLoss.Enabled And Thresholds.LinkLoss.Valid
                TextBox_LinkLoss.Enabled = Thresholds.LinkLoss.Enabled And Thresholds.LinkLoss.Valid
                CheckBox_EOF.Checked = Thresholds.EOF.Enabled And Thresholds.EOF.Valid

            End If

        End If

        ' The EOF check box is display-only: the user can't change it, and ApplyToTrace never
        ' writes EOF back.
        CheckBox_EOF.Enabled = False

        ' The flag is cleared before VerifyAll so later user edits behave normally; VerifyAll only
        ' changes colours and raises none of the guarded handlers.
        programmaticInput = False

        ' Colours every box at once, so bad values loaded from a file show red before the user
        ' touches anything.
        VerifyAll()

    End Sub

    ''' <summary>
    ''' Runs every check without stopping at the first failure, so each enabled box gets its red or
    ''' black colour in one pass. The result is True only if every check passed.
    ''' </summary>
    Private Function VerifyAll() As Boolean
        Dim AllValid = True

        If Not Verify_SpliceLoss() Then AllValid = False
        If Not Verify_ConnectorLoss() Then AllValid = False
        If Not Verify_Reflectance() Then AllValid = False
        If Not Verify_SpanAtt() Then AllValid = False
        If Not Verify_SystemORL() Then AllValid = False
        If Not Verify_LinkLoss() Then AllValid = False
        If Not Verify_LinkLength() Then AllValid = False
        If Not Verify_Attenuation() Then AllValid = False

        Return AllValid
    End Function

    ''' <summary>
    ''' Each Verify_ wrapper fixes the inclusive range for one box. Reflectance takes a negative
    ''' range, so -45.00 passes while -20.00 fails.
    ''' </summary>
    Private Function Verify_SpliceLoss()
        Return Verify_Generic(TextBox_SpliceLoss, 0, 40)
    End Function

    Private Function Verify_ConnectorLoss()
        Return Verify_Generic(TextBox_ConnectorLoss, 0, 40)
    End Function

    Private Function Verify_Reflectance()
        Return Verify_Generic(TextBox_Reflectance, -65, -30)
    End Function

    Private Function Verify_SpanAtt()
        Return Verify_Generic(TextBox_SpanAtt, 0, 100)
    End Function

    Private Function Verify_SystemORL()
        ' System ORL must lie between 14.5 and 60 inclusive, so 14 is rejected and 14.5 is
        ' accepted.
        Return Verify_Generic(TextBox_SystemORL, 14.5, 60)
    End Function

    Private Function Verify_IntegratedORL()
        Return Verify_Generic(TextBox_SpanAtt, 25, 60)
    End Function

    Private Function Verify_LinkLoss()
        Return Verify_Generic(TextBox_LinkLoss, 0, 40)
    End Function

    Private Function Verify_LinkLength()
        Return Verify_Generic(TextBox_LinkLength, 0, 250)
    End Function

    Private Function Verify_Attenuation()
        Return Verify_Generic(TextBox_Attenuation, 0, 100)
    End Function

    ''' <summary>
    ''' Returns True for a disabled box whatever its text, so an unchecked limit never blocks
    ''' saving. An enabled box must parse as a Double under the current culture and lie within min
    ''' and Max inclusive. For splice loss (0 to 40), 40 passes, while 40.01 and "abc" fail and turn
    ''' red.
    ''' </summary>
    Private Function Verify_Generic(ByRef textbox As TextBox, min As Double, Max As Double) As Boolean

        ' The colour is reset to black first, so a box that has been fixed since its last check
        ' loses its red, including a box that has since been disabled.
        textbox.ForeColor = Color.Black

        If textbox.Enabled = False Then Return True

        Dim Value As Double
        If Not Double.TryParse(textbox.Text, Value) Then
            textbox.ForeColor = Color.Red
            Return False
        End If
        If Value < min Or Value > Max Then
            textbox.ForeColor = Color.Red
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The form opens on whatever the primary trace currently uses: its saved test standard if it
    ''' has one, otherwise its stored thresholds.
    ''' </summary>
    Private Sub Form_Threshold_Editor_Load(sender As Object, e As EventArgs) Handles Me.Load
        Init(frmMain.OTDR.Graph.PrimaryTrace.Thresholds, frmMain.OTDR.Graph.PrimaryTrace.TestStandard)
    End Sub

    ''' <summary>
    ''' Saves to the primary trace only, then clears the traces and reloads this one from its file,
    ''' so the main form works from the data just written.
    ''' </summary>
    Private Sub Button_Save_Click(sender As Object, e As EventArgs) Handles Button_Save.Click

        ' Validation must come first because ApplyToTrace converts the text with Parse, which
        ' throws on text that isn't a number.
        If Not VerifyAll() Then
            MessageBox.Show(My.Resources.str_Fix_errors_before_continuing, My.Resources.str_Invalid_Entry_Detected, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ApplyToTrace(frmMain.OTDR.Graph.PrimaryTrace)

        ' The path is copied before ClearTraces so it is still at hand for the reload.
        Dim Path As String = frmMain.OTDR.Graph.PrimaryTrace.FilePath
        frmMain.ClearTraces()
        frmMain.LoadTelcordiaTraceFromPath(Path)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Applies the same form state to every file in the main file list. Each file is changed and
    ''' saved in turn.
    ''' </summary>
    Private Sub Button_ApplyToDirectory_Click(sender As Object, e As EventArgs) Handles Button_ApplyToDirectory.Click

        If Not VerifyAll() Then
            MessageBox.Show(My.Resources.str_Fix_errors_before_continuing, My.Resources.str_Invalid_Entry_Detected, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim ErrMessage As String = ""

        ' Each list item's Name holds the full file path. A missing file is noted and skipped
        ' rather than stopping the loop, and all missing files are reported in one message
        ' afterward.
        For Each Entry In frmMain.ListView_FileList.Items
            Dim Path As String = CType(Entry, ListViewItem).Name
            If Not IO.File.Exists(Path) Then
                ErrMessage &= My.Resources.str_File_not_found + ": " + Path + vbCrLf
            Else
                ' When the path matches the primary trace, the loaded trace object itself is
                ' updated rather than a separate copy of the same file.
                If Path = frmMain.OTDR.Graph.PrimaryTrace.FilePath Then
                    ApplyToTrace(frmMain.OTDR.Graph.PrimaryTrace)
                Else
                    ' Any other trace is built from its path and loaded before its limits are
                    ' replaced and saved.
                    Dim NewTrace As New OTDR_Trace_Class(Path)
                    NewTrace.Load()
                    ApplyToTrace(NewTrace)
                End If
            End If
        Next

        If ErrMessage <> "" Then
            MessageBox.Show(ErrMessage, My.Resources.str_File_not_found, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        ' Pass status in the file list is recomputed only after every file has been saved.
        frmMain.FileList_Refresh_PassStatus()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Same flow as Button_ApplyToDirectory_Click, but over the selected items only. With nothing
    ''' selected, no file is changed and the form just refreshes the list and closes.
    ''' </summary>
    Private Sub Button_ApplyToSelected_Click(sender As Object, e As EventArgs) Handles Button_ApplyToSelected.Click

        If Not VerifyAll() Then
            MessageBox.Show(My.Resources.str_Fix_errors_before_continuing, My.Resources.str_Invalid_Entry_Detected, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim ErrMessage As String = ""

        For Each Entry In frmMain.ListView_FileList.SelectedItems
            Dim Path As String = CType(Entry, ListViewItem).Name
            If Not IO.File.Exists(Path) Then
                ErrMessage &= My.Resources.str_File_not_found + ": " + Path + vbCrLf
            Else
                If Path = frmMain.OTDR.Graph.PrimaryTrace.FilePath Then
                    ApplyToTrace(frmMain.OTDR.Graph.PrimaryTrace)
                Else
                    Dim NewTrace As New OTDR_Trace_Class(Path)
                    NewTrace.Load()
                    ApplyToTrace(NewTrace)
                End If
            End If
        Next

        If ErrMessage <> "" Then
            MessageBox.Show(ErrMessage, My.Resources.str_File_not_found, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        frmMain.FileList_Refresh_PassStatus()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Copies the form's limits onto t and saves it. Every TrendData limit and the reflectance
    ''' threshold are switched off and zeroed first. This way a limit the form leaves unchecked, or
    ''' one a preset doesn't use, doesn't carry over from the earlier settings.
    ''' </summary>
    Private Sub ApplyToTrace(ByRef t As OTDR_Trace_Class)

        'Delete existing thresholds on trace
        t.TrendData.SpliceLossEnabled = False
        t.TrendData.SpliceLossMax = 0
        t.TrendData.ConnectorLossEnabled = False
        t.TrendData.ConnectorLossMax = 0
        t.Thresholds.Reflectance.Enabled = False
        t.Thresholds.Reflectance.Value = 0
        t.TrendData.LengthEnabled = False
        t.TrendData.LengthMax = 0
        t.TrendData.LinkLossEnabled = False
        t.TrendData.LinkLossMax = 0
        t.TrendData.SystemORLEnabled = False
        t.TrendData.SystemORLMax = 0
        t.TrendData.SpanAttenuationThresholdEnabled = False
        t.TrendData.SpanAttenuationThreshold = 0
        t.TrendData.AttenuationEnabled = False
        t.TrendData.AttenuationMax = 0

        ' Any index above 0 is taken as a named preset; index 0, or no selection (-1), falls
        ' through to the custom branch. A preset stores only the standard itself on the trace, and
        ' the TrendData limits stay cleared.
        If ComboBox_Presets.SelectedIndex > 0 Then

            'We are applying a preset
            t.TestStandard = GetTestStandardFromName(ComboBox_Presets.SelectedItem)

        Else

            'We are using custom thresholds

            If t.TrendData.TrendFile = True Then

                'We are setting thresholds from a file - Telcordia or Trend data
                'These are all set in trendData

                t.TestStandard = Nothing

                ' Parse can't fail for a checked box here. Init, Clear and the checkbox handlers
                ' keep each text box enabled exactly when its box is checked, and VerifyAll has
                ' already parsed every enabled box. Most TrendData limits are stored as Single,
                ' while reflectance and span attenuation are stored as Double.
                If CheckBox_SpliceLoss.Checked Then
                    t.TrendData.SpliceLossEnabled = True
                    t.TrendData.SpliceLossMax = Single.Parse(TextBox_SpliceLoss.Text)
                End If

                If CheckBox_ConnectorLoss.Checked Then
                    t.TrendData.ConnectorLossEnabled = True
                    t.TrendData.ConnectorLossMax = Single.Parse(TextBox_ConnectorLoss.Text)
                End If

                ' Reflectance is the one trend-file limit kept in Thresholds rather than
                ' TrendData, matching where Init reads it from.
                If CheckBox_Reflectance.Checked Then
                    t.Thresholds.Reflectance.Enabled = True
                    t.Thresholds.Reflectance.Value = Double.Parse(TextBox_Reflectance.Text)
                End If

                If CheckBox_SpanAtt.Checked Then
                    t.TrendData.SpanAttenuationThresholdEnabled = True
                    t.TrendData.SpanAttenuationThreshold = Double.Parse(TextBox_SpanAtt.Text)
                End If

                If CheckBox_LinkLength.Checked Then
                    t.TrendData.LengthEnabled = True
                    t.TrendData.LengthMax = Single.Parse(TextBox_LinkLength.Text)
                End If

                If CheckBox_Attenuation.Checked Then
                    t.TrendData.AttenuationEnabled = True
                    t.TrendData.AttenuationMax = Single.Parse(TextBox_Attenuation.Text)
                End If

                If CheckBox_LinkLoss.Checked Then
                    t.TrendData.LinkLossEnabled = True
                    t.TrendData.LinkLossMax = Single.Parse(TextBox_LinkLoss.Text)
                End If

                If CheckBox_SystemORL.Checked Then
                    t.TrendData.SystemORLEnabled = True
                    t.TrendData.SystemORLMax = Single.Parse(TextBox_SystemORL.Text)
                End If

            Else

                'Not a trend file - these are set in the trace's own thresholds

                t.TestStandard = Nothing

                ' Enabled is copied straight from each check box, but Value is overwritten only
                ' when the box is checked. An unchecked limit therefore keeps its old number while
                ' switched off, except reflectance, which was zeroed above. Only these five limits
                ' are written for non-trend files.
                t.Thresholds.SpliceLoss.Enabled = CheckBox_SpliceLoss.Checked
                If CheckBox_SpliceLoss.Checked Then t.Thresholds.SpliceLoss.Value = Double.Parse(TextBox_SpliceLoss.Text)

                t.Thresholds.ConnectorLoss.Enabled = CheckBox_ConnectorLoss.Checked
                If CheckBox_ConnectorLoss.Checked Then t.Thresholds.ConnectorLoss.Value = Double.Parse(TextBox_ConnectorLoss.Text)

                t.Thresholds.Reflectance.Enabled = CheckBox_Reflectance.Checked
                If CheckBox_Reflectance.Checked Then t.Thresholds.Reflectance.Value = Double.Parse(TextBox_Reflectance.Text)

                t.Thresholds.SystemORL.Enabled = CheckBox_SystemORL.Checked
                If CheckBox_SystemORL.Checked Then t.Thresholds.SystemORL.Value = Double.Parse(TextBox_SystemORL.Text)

                t.Thresholds.LinkLoss.Enabled = CheckBox_LinkLoss.Checked
                If CheckBox_LinkLoss.Checked Then t.Thresholds.LinkLoss.Value = Double.Parse(TextBox_LinkLoss.Text)

            End If
        End If

        ' Save runs on every path, so choosing a preset is also stored in the file.
        t.Save()

    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Any user edit to a value moves the combo to Custom, since the numbers no longer match a
    ''' preset, and then re-checks only this box. Setting SelectedItem from code does not raise
    ''' SelectionChangeCommitted, so Init does not run and the typed text is kept. The same pattern
    ''' repeats for each text box below.
    ''' </summary>
    Private Sub TextBox_SpliceLoss_TextChanged(sender As Object, e As EventArgs) Handles TextBox_SpliceLoss.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_SpliceLoss()
    End Sub

    Private Sub TextBox_ConnectorLoss_TextChanged(sender As Object, e As EventArgs) Handles TextBox_ConnectorLoss.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_ConnectorLoss()
    End Sub

    Private Sub TextBox_Reflectance_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Reflectance.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_Reflectance()
    End Sub

    Private Sub TextBox_SpanAtt_TextChanged(sender As Object, e As EventArgs) Handles TextBox_SpanAtt.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_SpanAtt()
    End Sub

    Private Sub TextBox_SystemORL_TextChanged(sender As Object, e As EventArgs) Handles TextBox_SystemORL.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_SystemORL()
    End Sub

    Private Sub TextBox_LinkLoss_TextChanged(sender As Object, e As EventArgs) Handles TextBox_LinkLoss.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_LinkLoss()
    End Sub

    Private Sub TextBox_LinkLength_TextChanged(sender As Object, e As EventArgs) Handles TextBox_LinkLength.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_LinkLength()
    End Sub

    Private Sub TextBox_Attenuation_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Attenuation.TextChanged
        If programmaticInput Then Exit Sub
        ComboBox_Presets.SelectedItem = "Custom"
        Verify_Attenuation()
    End Sub

    ''' <summary>
    ''' Toggling a limit enables or disables its text box to match and marks the settings as Custom.
    ''' The box isn't re-verified here; its colour updates on the next edit or when a button runs
    ''' VerifyAll. The same pattern repeats for each check box below.
    ''' </summary>
    Private Sub CheckBox_SpliceLoss_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_SpliceLoss.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_SpliceLoss.Checked = True Then
            TextBox_SpliceLoss.Enabled = True
        Else
            TextBox_SpliceLoss.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_ConnectorLoss_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_ConnectorLoss.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_ConnectorLoss.Checked = True Then
            TextBox_ConnectorLoss.Enabled = True
        Else
            TextBox_ConnectorLoss.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_Reflectance_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Reflectance.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_Reflectance.Checked = True Then
            TextBox_Reflectance.Enabled = True
        Else
            TextBox_Reflectance.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_SpanAttenuation_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_SpanAtt.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_SpanAtt.Checked = True Then
            TextBox_SpanAtt.Enabled = True
        Else
            TextBox_SpanAtt.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_LinkLoss_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_LinkLoss.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_LinkLoss.Checked = True Then
            TextBox_LinkLoss.Enabled = True
        Else
            TextBox_LinkLoss.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_SystemORL_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_SystemORL.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_SystemORL.Checked = True Then
            TextBox_SystemORL.Enabled = True
        Else
            TextBox_SystemORL.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_LinkLength_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_LinkLength.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_LinkLength.Checked = True Then
            TextBox_LinkLength.Enabled = True
        Else
            TextBox_LinkLength.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    Private Sub CheckBox_Attenuation_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Attenuation.CheckedChanged
        If programmaticInput Then Exit Sub
        If CheckBox_Attenuation.Checked = True Then
            TextBox_Attenuation.Enabled = True
        Else
            TextBox_Attenuation.Enabled = False
        End If
        ComboBox_Presets.SelectedItem = "Custom"
    End Sub

    ''' <summary>
    ''' Maps a combo display string to one of frmMain's standard objects by string equality. Any
    ''' other text, including Custom, returns Nothing, which Init treats as a signal to use the
    ''' trace's stored thresholds.
    ''' </summary>
    Public Function GetTestStandardFromName(name As String) As frmMain.TestStandardClass
        If name = "ANSI/TIA 568.3-E: 2022" Then Return frmMain.STANDARD_ANSI_TIA_568_3_E_2022
        If name = "ISO/IEC 14763-3: 2014" Then Return frmMain.STANDARD_ISO_IEC_14763_3_2014
        If name = "ISO/IEC 11801-2017" Then Return frmMain.STANDARD_ISO_IEC_11801_2017
        If name = "EN 50173: 2018" Then Return frmMain.STANDARD_EN_50173_2018

        If name = "1G-SX OM1" Then Return frmMain.STANDARD_1G_SX_OM1
        If name = "1G-SX OM2" Then Return frmMain.STANDARD_1G_SX_OM2
        If name = "1G-LX OMx" Then Return frmMain.STANDARD_1G_LX_OMX
        If name = "10G-S OM3" Then Return frmMain.STANDARD_10G_S_OM3
        If name = "10G-S OM4" Then Return frmMain.STANDARD_10G_S_OM4
        If name = "10G-LX4 OMx" Then Return frmMain.STANDARD_10G_LX4_OMX
        If name = "40G-SR4 OM3" Then Return frmMain.STANDARD_40G_SR4_OM3
        If name = "40G-SR4 OM4" Then Return frmMain.STANDARD_40G_SR4_OM4
        If name = "100G-SR4 OM3" Then Return frmMain.STANDARD_100G_SR4_OM3
        If name = "100G-SR4 OM4" Then Return frmMain.STANDARD_100G_SR4_OM4
        If name = "100G-SR10 OM3" Then Return frmMain.STANDARD_100G_SR10_OM3
        If name = "100G-SR10 OM4" Then Return frmMain.STANDARD_100G_SR10_OM4
        If name = "1G-LX SM" Then Return frmMain.STANDARD_1G_LX_SM
        If name = "10G-LX4 SM" Then Return frmMain.STANDARD_10G_LX4_SM
        If name = "10G-E SM" Then Return frmMain.STANDARD_10G_E_SM
        If name = "10G-L SM" Then Return frmMain.STANDARD_10G_L_SM
        If name = "40G-LR4 SM" Then Return frmMain.STANDARD_40G_LR4_SM
        If name = "100G-LR4 SM" Then Return frmMain.STANDARD_100G_LR4_SM

        ' An unlisted name yields Nothing, so ApplyToTrace would then store no standard on the
        ' trace.
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs only for choices the user commits, not for SelectedItem writes from code. Picking a
    ''' standard reloads the form with that standard's limits. Picking Custom finds no standard, so
    ''' the form reloads from the primary trace and any unsaved edits are discarded.
    ''' </summary>
    Private Sub ComboBox_Presets_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBox_Presets.SelectionChangeCommitted
        If programmaticInput Then Exit Sub
        Init(frmMain.OTDR.Graph.PrimaryTrace.Thresholds, GetTestStandardFromName(ComboBox_Presets.SelectedItem))
    End Sub

End Class
