''' <summary>
''' Flags likely macro bends by comparing the same splice at two wavelengths. It sets Flags.Macro
''' only and leaves pass/fail unchanged.
''' </summary>
Public Class Macrobend_Analysis

    ''' <summary>
    ''' Searches for and identifies the splices who present a high amount of macro bend
    ''' If so, highlights them but does not change the pass fail status.
    ''' If the analysis can't be completed, reports a meaningful message 
    ''' Returns a boolean value describing the existance of an error.
    ''' </summary>
    ''' <param name="msg">The error message returned (if any)</param>
    Public Shared Function Analyze(ByRef msg As String) As Boolean

        Dim cnt As Integer = 0
        msg = Nothing

        'Check if anything is wrong
        If Not CheckRequirements(msg) Then Return False

        'Check if any data exists
        If CheckExistingData() Then

            'if data exists ask to remove it
            If MessageBox.Show(My.Resources.str_The_primary_trace_already_has_macro_bend_data, My.Resources.str_Warning, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                'Remove data
                RemoveExistingData()
            End If

            ' When macro data already exists, this returns without analysing, whatever the user
            ' answered, and msg stays Nothing. The analysis needs another run after removal.
            Return True

        End If

        'Event search threshold
        Dim threshold As Integer = Math.Round(0.005 * frmMain.OTDR.Graph.PrimaryTrace.ZedGraph.CurveItem.NPts)

        'Find high loss events on the primary trace and compare them with the ones on the secondary
        For Each e1 As OTDR_Event_Class In frmMain.OTDR.Graph.PrimaryTrace.Events.Collection

            Dim eventInSecondaryTrace As Boolean = False
            ' Only plain splices are compared, as decided by ValidSpliceEvent.
            If Not ValidSpliceEvent(e1) Then Continue For

            'If the selected event has an event on the secondary trace
            For Each e2 As OTDR_Event_Class In frmMain.OTDR.Graph.SecondaryTrace.Events.Collection
                If ValidSpliceEvent(e2) Then
                    ' Events are matched by point index within 0.5% of the primary's point count,
                    ' e.g. 80 points for 16000. This assumes both traces have the same point
                    ' spacing, but CheckRequirements checks only range and pulse width.
                    If EventsAtSameDistance(e1, e2, threshold) Then
                        eventInSecondaryTrace = True
                        If e1.Loss > e2.Loss Then
                            ' The primary (longer wavelength) must lose more than 0.25 dB extra:
                            ' 0.40 against 0.10 is flagged, 0.30 against 0.10 is not. Each
                            ' matching secondary event adds to cnt.
                            If e1.Loss - e2.Loss > 0.25 Then
                                e1.Flags.Macro = True
                                cnt = cnt + 1
                            End If
                        End If
                    End If
                End If
            Next

            'If the selected event does not have an event on the secondary trace
            If eventInSecondaryTrace = False Then
                ' A splice seen only at the longer wavelength is also counted as a bend.
                e1.Flags.Macro = True
                cnt = cnt + 1
            End If

        Next

        'Save file
        frmMain.OTDR.Graph.PrimaryTrace.Save()
        ' Reloaded after saving so the graph and event table show the stored flags.
        frmMain.OTDR.Graph.PrimaryTrace.Load()
        frmMain.OTDR.EventTable.Refresh()

        'Alert the user in case: 1-No macrobend found, 2- 1 Macrobend found, 3- multiple macrobends found
        If cnt = 0 Then
            msg = My.Resources.str_No_macro_bends_found
        ElseIf cnt = 1 Then
            msg = My.Resources.str_One_macro_bend_found
        Else
            msg = cnt.ToString & " " & My.Resources.str_Macro_bends_found
        End If

        Return True

    End Function

    ''' <summary>
    ''' Clears every Macro flag and saves the trace immediately.
    ''' </summary>
    Private Shared Sub RemoveExistingData()

        For Each e As OTDR_Event_Class In frmMain.OTDR.Graph.PrimaryTrace.Events.Collection
            If e.Flags.Macro = True Then
                e.Flags.Macro = False
            End If
        Next

        frmMain.OTDR.Graph.PrimaryTrace.Save()
        frmMain.OTDR.Graph.PrimaryTrace.Load()
        frmMain.OTDR.EventTable.Refresh()

    End Sub

    Private Shared Function CheckExistingData() As Boolean

        'Check for existing data
        For Each e As OTDR_Event_Class In frmMain.OTDR.Graph.PrimaryTrace.Events.Collection
            If e.Flags.Macro = True Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' The traces need equal range and pulse width but different wavelengths, and the primary must
    ''' have the longer one.
    ''' </summary>
    Private Shared Function CheckRequirements(ByRef msg As String) As Boolean

        Dim trc1 As OTDR_Trace_Class = frmMain.OTDR.Graph.PrimaryTrace
        Dim trc2 As OTDR_Trace_Class = frmMain.OTDR.Graph.SecondaryTrace

        If frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then

            'Traces NOT loaded.
            msg = My.Resources.str_No_traces_are_loaded_Please_load_the_two_traces_to_compare__macro
            Return False

        ElseIf frmMain.OTDR.Graph.LoadedTraces.Count = 1 Then
            'Only one trace loaded
            msg = My.Resources.str_Only_one_trace_is_loaded_Please_load_the_two_traces_to_compare__macro
            Return False

        Else

            Dim trc21 As OTDR_Trace_Class = frmMain.OTDR.Graph.LoadedTraces.Item(1)
            Dim trc22 As OTDR_Trace_Class = frmMain.OTDR.Graph.LoadedTraces.Item(2)

            'Traces ranges are different
            If trc21.RangeInMeters <> trc22.RangeInMeters Then
                msg = My.Resources.str_The_loaded_traces_do_not_have_the_same_range__macro
                Return False
            End If

            'Traces pulse widths are different
            If trc21.PulseWidthInNanoseconds <> trc22.PulseWidthInNanoseconds Then
                msg = My.Resources.str_The_loaded_traces_do_not_have_the_same_pulse_width__macro
                Return False
            End If

            'Traces wavelengths are the same
            If trc21.WavelengthInPicometers = trc22.WavelengthInPicometers Then
                msg = My.Resources.str_The_loaded_traces_do_not_have_the_same_wavelength__macro
                Return False
            End If

            'The Primary trace's wavelength is less than the secondary wavelength
            If trc22.WavelengthInPicometers > trc21.WavelengthInPicometers Then
                msg = My.Resources.str_The_primary_trace_must_have_a_longer_wavelength_than_the_secondary_trace
                Return False
            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' A splice is any event that is none of the listed kinds. Or evaluates every flag.
    ''' </summary>
    Private Shared Function ValidSpliceEvent(ByRef e As OTDR_Event_Class) As Boolean

        'Both events are splice events
        If e.Flags.Span Or e.Flags.Launch Or e.Flags.EOF Or e.Flags.Receive _
            Or e.Flags.Reflective Or e.Flags.Saturated Or e.Flags.TTI_Link Then Return False
        Return True

    End Function

    ''' <summary>
    ''' The bounds are strict, giving 2*thr-1 matching indices. thr is 0 when NPts is 100 or fewer
    ''' (0.5 rounds to 0), so nothing matches and every valid splice is flagged.
    ''' </summary>
    Private Shared Function EventsAtSameDistance(ByRef e1 As OTDR_Event_Class, ByRef e2 As OTDR_Event_Class, thr As Integer) As Boolean

        'Compare both event indexes
        If e1.Index > e2.Index - thr And e1.Index < e2.Index + thr Then
            'If we have an event
            'We are are considering them to be the same event
            Return True
        Else
            'No event matches this description
            Return False
        End If

    End Function

End Class
