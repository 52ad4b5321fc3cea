''' <summary>
''' Averages each event loss over two opposite-direction traces and writes the result to a new .sor
''' file based on the primary trace.
''' </summary>
Public Class Bidirectional_Analysis

    ''' <summary>
    ''' Returns False with err set when a requirement fails, and False with err Nothing when the
    ''' user cancels the save dialog.
    ''' </summary>
    Public Shared Function Analyze(ByRef err As String) As Boolean

        'Make sure the requirements are respected
        If Not CheckRequirements(err) Then
            Return False
        End If

        'Ask the user where to save the file
        With frmMain.SaveFileDialog1
            .Filter = "Telcordia File|*.sor"
            .FileName = "BiDi - [" & IO.Path.GetFileNameWithoutExtension(frmMain.OTDR.Graph.PrimaryTrace.FilePath) & "] + [" &
                                       IO.Path.GetFileNameWithoutExtension(frmMain.OTDR.Graph.SecondaryTrace.FilePath) & "].sor"
            ' GetParent of a file path gives its folder, so the dialog opens beside the primary
            ' trace.
            .InitialDirectory = IO.Directory.GetParent(frmMain.OTDR.Graph.PrimaryTrace.FilePath).ToString()
        End With

        If frmMain.SaveFileDialog1.ShowDialog <> DialogResult.OK Then
            err = Nothing
            Return False
        End If

        'This is the sequence of actions:
        'Build a copy of the first file
        'Build a copy of the second file.
        'Calculate both files range in kilometers.
        'Iterate through every event of file 1.
        'Check if there is a valid event in the file 2 distance +/- 0.02.
        'If yes, update the copy of the first file.
        'Save the first file copy.

        'Create 2 traces objects copies
        Dim trc1 As OTDR_Trace_Class = frmMain.OTDR.Graph.PrimaryTrace
        ' Separate instances are built from the file paths, so the distance reversal and loss
        ' edits below act on these objects and not on the displayed secondary. trc1 is only read.
        Dim trc2 As New OTDR_Trace_Class(frmMain.OTDR.Graph.SecondaryTrace.FilePath)
        Dim trc1_copy As New OTDR_Trace_Class(frmMain.OTDR.Graph.PrimaryTrace.FilePath)
        trc2.Load()
        trc1_copy.Load()

        'Calculate the first file range.
        Dim trc1_length As Double = trc1.ZedGraph.CurveItem.NPts - trc1.EOF.Index

        'Distance from secondary trace end of fiber
        'Reverse all colluimination events on secondary trace.
        For Each e As OTDR_Event_Class In trc2.Events.Collection

            If e.Flags.Span Then Continue For

            ' Mirrors positions so both traces measure from the primary's launch end. For example,
            ' an event at 1.2 km on a 5.0 km trace moves to 3.8 km. Anything beyond EOF is clamped
            ' to 0.
            Dim d As Double = trc2.EOF.DistanceInKilometers - e.DistanceInKilometers
            If d < 0 Then d = 0
            e.DistanceInKilometers = d

        Next

        'Match window in kilometers (0.02 km / 20 m)
        Dim onePoint As Double = 0.02

        'For every event in the reference file
        For Each e1 As OTDR_Event_Class In trc1.Events.Collection

            ' Launch events (near zero distance) and the EOF are not averaged. The EOF test is an
            ' exact Double comparison.
            If e1.DistanceInKilometers < 0.0001 Then Continue For
            If e1.DistanceInKilometers = trc1.EOF.DistanceInKilometers Then Continue For
            If e1.Flags.Span Then Continue For

            'For every event in the reversed file
            For Each e2 As OTDR_Event_Class In trc2.Events.Collection

                'File A and B are reversed BiDirectional.
                'So in other words, we are looking for events where 
                'file A and file B have entered events that match but are "Not reversed"

                'So, both the REFERENCE and REVERSED events should be "Reflective" Or "Non reflective".

                'In the BP file they can't match so we don't check here

                'Is it a valid match event for copy A?
                If e2.DistanceInKilometers < 0.0001 Then Continue For
                If e2.DistanceInKilometers = trc2.EOF.DistanceInKilometers Then Continue For
                If e2.Flags.Span Then Continue For

                'Is there a match? 
                If Not MatchEvent(e1, e2, onePoint) Then Continue For

                'Calculate the average loss.
                Dim avgLoss As Double = (e1.Loss + e2.Loss) / 2

                'Update the event on the BidirectionalOriginal file.
                For Each e3 As OTDR_Event_Class In trc1_copy.Events.Collection
                    ' Index ties the event to its counterpart in the copy, which was loaded from
                    ' the same file. If several secondary events fall in the window, each one
                    ' overwrites the loss, so the last match wins.
                    If e3.Flags.Span Then Continue For
                    If e1.Index = e3.Index Then
                        e3.Loss = avgLoss
                    End If
                Next

            Next

        Next

        'Save file.
        trc1_copy.FilePath = frmMain.SaveFileDialog1.FileName
        ' Writes to the path chosen in the dialog, which was set just above.
        trc1_copy.Save()

        Return True

    End Function

    Private Shared Function MatchEvent(ByRef e1 As OTDR_Event_Class, ByRef e2 As OTDR_Event_Class, threshold As Double) As Boolean

        ' Strict bounds around e2, in kilometers. The threshold passed in is 0.02 km, so the
        ' window is 20 m either side.
        If e1.DistanceInKilometers > e2.DistanceInKilometers - threshold And e1.DistanceInKilometers < e2.DistanceInKilometers + threshold Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns False with err set to the first failing condition. The EOF checks must precede every
    ''' use of EOF distance, both here and in Analyze.
    ''' </summary>
    Private Shared Function CheckRequirements(ByRef err As String) As Boolean

        'Compare the distance between two splice events
        'if smaller than 0.02km (20m OR 65ft) we have a match

        Dim trc1 As OTDR_Trace_Class = frmMain.OTDR.Graph.PrimaryTrace
        Dim trc2 As OTDR_Trace_Class = frmMain.OTDR.Graph.SecondaryTrace

        If frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then

            'Traces NOT loaded.
            err = My.Resources.str_No_traces_are_loaded_Please_load_the_two_traces_to_compare
            Return False

        ElseIf frmMain.OTDR.Graph.LoadedTraces.Count = 1 Then

            'Only one trace loaded
            err = My.Resources.str_Only_one_trace_is_loaded_Please_load_the_two_traces_to_compare
            Return False

        Else

            ' The range, pulse width and wavelength checks use LoadedTraces items 1 and 2. The
            ' EOF, length and point-count checks use the primary and secondary properties.
            Dim secondary As OTDR_Trace_Class = frmMain.OTDR.Graph.LoadedTraces.Item(1)
            Dim secondary_copy As OTDR_Trace_Class = frmMain.OTDR.Graph.LoadedTraces.Item(2)

            'Traces ranges are different
            If secondary.RangeInMeters <> secondary_copy.RangeInMeters Then
                err = My.Resources.str_The_loaded_traces_do_not_have_the_same_range
                Return False
            End If

            'Traces pulse widths are different
            If secondary.PulseWidthInNanoseconds <> secondary_copy.PulseWidthInNanoseconds Then
                err = My.Resources.str_The_loaded_traces_do_not_have_the_same_pulse_width
                Return False
            End If

            'Traces wavelength are different
            If secondary.WavelengthInPicometers <> secondary_copy.WavelengthInPicometers Then
                err = My.Resources.str_The_loaded_traces_do_not_have_the_same_wavelength
                Return False
            End If

            'primary eof event is missing ?
            If trc1.EOF Is Nothing Then
                err = My.Resources.str_The_primary_trace_has_no_end_of_fiber_event
                Return False
            End If

            'secondary eof event is missing ?
            If trc2.EOF Is Nothing Then
                err = My.Resources.str_The_secondary_trace_has_no_end_of_fiber_event
                Return False
            End If

            'Traces ranges differ by more than 0.02 Km / 20 m / 65 ft
            If (trc1.EOF.DistanceInKilometers < trc2.EOF.DistanceInKilometers - 0.02) Or (trc1.EOF.DistanceInKilometers > trc2.EOF.DistanceInKilometers + 0.02) Then
                err = My.Resources.str_The_selected_traces_have_two_different_lengths
                Return False
            End If

            'Traces do not have the same number of data points
            If trc1.ZedGraph.CurveItem.NPts <> trc2.ZedGraph.CurveItem.NPts Then
                err = My.Resources.str_The_loaded_traces_do_not_have_the_same_number_of_data_points
                Return False
            End If

            Return True

        End If

    End Function

End Class
