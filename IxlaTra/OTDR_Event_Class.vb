' Models one event on an OTDR trace, either a point event or a span, with its measured values,
' role flags and pass/fail result. DeterminePassStatus grades the event against limits taken from
' the parent trace's test standard, trend data or own thresholds. The launch, receive and
' end-of-fiber methods keep those roles unique across the trace's events and save the parent
' trace. RemoveEvent, SetEndOfFiber and RecalculateLoss then clear the display and reload the
' trace from its file path through frmMain, and neighbour lookups walk frmMain's primary trace in
' collection order.
Option Explicit On

Public Class OTDR_Event_Class
    Public ParentTrace As OTDR_Trace_Class
    Public Flags As OTDR_Event_Flags
    Public Index As Integer
    Public SpanBeginIndex As Integer
    Public SpanEndIndex As Integer
    Public DistanceInKilometers As Double
    Public PropagationTime As Integer
    Public Reflectance As Double
    Public TwoPoint As Double
    Public dBPerKilometer As Double
    Public Loss As Double
    Public SplitterCount As Integer

    ''' <summary>
    ''' Overall is false when any checked limit fails; Loss and Reflectance mark which one failed,
    ''' and Enabled tells whether the event was graded at all.
    ''' </summary>
    Public Structure OTDR_Event_Flags_PassFail
        Public Overall As Boolean
        Public Loss As Boolean
        Public Reflectance As Boolean
        Public Link As Boolean
        Public Enabled As Boolean
    End Structure

    Public Structure OTDR_Event_Flags
        Public Span As Boolean
        Public Launch As Boolean
        Public Receive As Boolean
        Public Pass As OTDR_Event_Flags_PassFail
        Public Reflective As Boolean
        Public Saturated As Boolean
        Public EOF As Boolean
        Public PON_3_6_9 As Boolean
        Public PON_2_5_8 As Boolean
        Public Macro As Boolean
        Public TTI_Link As Boolean
    End Structure

    ''' <summary>
    ''' The parent supplies the thresholds, the event collection and Save used by the other methods.
    ''' </summary>
    Public Sub New(ByRef p As OTDR_Trace_Class)
        ParentTrace = p
    End Sub

    ''' <summary>
    ''' Starts from a full pass and clears flags on failure; several failures exit at once, so
    ''' checks after them are skipped. Spans are graded by dB per kilometer only when the trace is a
    ''' trend file with the span threshold enabled, and non-span EOF events are not graded.
    ''' </summary>
    Public Sub DeterminePassStatus()

        Flags.Pass.Overall = True
        Flags.Pass.Loss = True
        Flags.Pass.Reflectance = True
        Flags.Pass.Link = True
        Flags.Pass.Enabled = True

        If Flags.Span Then

            If ParentTrace.TrendData.TrendFile = True And ParentTrace.TrendData.SpanAttenuationThresholdEnabled = True Then

                Flags.Pass.Enabled = True

                If dBPerKilometer > ParentTrace.TrendData.SpanAttenuationThreshold Then
                    Flags.Pass.Overall = False
                    Exit Sub
                End If

            Else
                Flags.Pass.Enabled = False
                Exit Sub
            End If

        Else

            If Flags.EOF Then
                Flags.Pass.Enabled = False
                Exit Sub
            End If

            If Flags.Reflective Then

                ' Sources are picked by an ElseIf chain: a present test standard wins even when
                ' its limit is disabled, then a trend file, then the trace's thresholds. E.g. Loss
                ' 0.8 against an enabled maxConnectorLoss of 0.75 clears Overall and Loss.
                If ParentTrace.TestStandard IsNot Nothing Then

                    If ParentTrace.TestStandard.maxConnectorLoss.Enabled = True Then

                        If Loss > ParentTrace.TestStandard.maxConnectorLoss.Value Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Loss = False
                            Exit Sub
                        End If

                    End If

                ElseIf ParentTrace.TrendData.TrendFile = True Then

                    If ParentTrace.TrendData.ConnectorLossEnabled = True Then
                        If Loss > ParentTrace.TrendData.ConnectorLossMax Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Loss = False
                        End If
                    End If

                    If ParentTrace.Thresholds.Reflectance.Enabled And ParentTrace.Thresholds.Reflectance.Valid And Reflectance Then
                        If Reflectance > ParentTrace.Thresholds.Reflectance.Value Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Reflectance = False
                            Exit Sub
                        End If
                    End If

                Else

                    ' A loss failure does not exit here, so reflectance is still checked and both
                    ' flags can end up false.
                    If ParentTrace.Thresholds.ConnectorLoss.Enabled And ParentTrace.Thresholds.ConnectorLoss.Valid Then
                        If Loss > ParentTrace.Thresholds.ConnectorLoss.Value Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Loss = False
                        End If
                    End If

                    If ParentTrace.Thresholds.Reflectance.Enabled And ParentTrace.Thresholds.Reflectance.Valid Then
                        If Reflectance > ParentTrace.Thresholds.Reflectance.Value Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Reflectance = False
                            Exit Sub
                        End If
                    End If

                End If

            Else

                ' Non-reflective events are checked as splices, with the same source order and no
                ' reflectance check.
                If ParentTrace.TestStandard IsNot Nothing Then

                    If ParentTrace.TestStandard.maxSpliceLoss.Enabled = True Then

                        If Loss > ParentTrace.TestStandard.maxSpliceLoss.Value Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Loss = False
                            Exit Sub
                        End If

                    End If

                ElseIf ParentTrace.TrendData.TrendFile = True Then

                    If ParentTrace.TrendData.SpliceLossEnabled = True Then
                        If Loss > ParentTrace.TrendData.SpliceLossMax Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Loss = False
                            Exit Sub
                        End If
                    End If

                Else

                    If ParentTrace.Thresholds.SpliceLoss.Enabled And ParentTrace.Thresholds.SpliceLoss.Valid Then
                        If Loss > ParentTrace.Thresholds.SpliceLoss.Value Then
                            Flags.Pass.Overall = False
                            Flags.Pass.Loss = False
                        End If
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Spans cannot be removed; otherwise the event is removed from the collection using its Index
    ''' text as key, and the trace is saved and reloaded from its file.
    ''' </summary>
    Public Sub RemoveEvent()

        If Flags.Span Then
            MessageBox.Show(My.Resources.str_Launch, "Error", MessageBoxButtons.OK)
            Return
        End If

        ParentTrace.Events.Collection.Remove(Index.ToString)
        ParentTrace.Save()

        Dim fPath As String = ParentTrace.FilePath

        Call frmMain.ClearTraces()
        Call frmMain.LoadTelcordiaTraceFromPath(fPath)

    End Sub

    ''' <summary>
    ''' Only spans can be the launch; clearing Launch on every event of frmMain's primary trace
    ''' first leaves a single launch span there.
    ''' </summary>
    Public Sub SetLaunch()
        If Flags.Span Then
            If Flags.Launch Then
                Return
            End If

            ' find launch span and disable it
            Dim i As OTDR_Event_Class
            For Each i In frmMain.OTDR.Graph.PrimaryTrace.Events.Collection
                i.Flags.Launch = False
            Next

            ' set this span as launch fiber
            Flags.Launch = True

            ParentTrace.Save()

        End If
    End Sub

    Public Sub ClearLaunch()
        If Flags.Span = True Then
            If Flags.Launch = True Then
                Flags.Launch = False
                ParentTrace.Save()
            End If
        End If
    End Sub

    Public Sub ToggleLaunch()
        If Flags.Launch = True Then
            ClearLaunch()
        Else
            SetLaunch()
        End If
    End Sub

    ''' <summary>
    ''' Makes this span the only receive span and clears EOF everywhere, then marks the event before
    ''' it as end of fiber. If there is none, GetPriorEvent returns Nothing and the assignment
    ''' throws, which is swallowed, leaving no EOF event.
    ''' </summary>
    Public Sub SetReceive()

        If Flags.Span Then
            If Flags.Receive Then
                Return
            End If

            ' find receive span and disable it
            Dim i As OTDR_Event_Class
            For Each i In ParentTrace.Events.Collection
                i.Flags.Receive = False
                i.Flags.EOF = False
            Next

            ' set this span as receive fiber
            Flags.Receive = True

            ' find prior event and mark as EOF
            Try
                GetPriorEvent.Flags.EOF = True
            Catch ex As Exception
            End Try

            ParentTrace.Save()
        End If

    End Sub

    ''' <summary>
    ''' Removes the receive role from every event and moves EOF to the event after this span; when
    ''' this span is last, the Nothing result throws and is swallowed.
    ''' </summary>
    Public Sub ClearReceive()
        If Flags.Span Then
            If Flags.Receive = True Then

                Dim i As OTDR_Event_Class

                ' find receive span and disable it

                For Each i In ParentTrace.Events.Collection
                    i.Flags.Receive = False
                    i.Flags.EOF = False
                Next

                ' find next event and mark as EOF
                Try
                    GetNextEvent.Flags.EOF = True
                Catch ex As Exception
                End Try

                ParentTrace.Save()
            End If
        End If
    End Sub

    Public Sub ToggleReceive()
        If Flags.Receive = True Then
            ClearReceive()
        Else
            SetReceive()
        End If
    End Sub

    ''' <summary>
    ''' Toggles EOF on a non-span event; setting it first clears EOF and Receive on every event so
    ''' it is the only end point. The trace is then saved and reloaded.
    ''' </summary>
    Public Sub SetEndOfFiber()
        Dim e As OTDR_Event_Class

        If Flags.Span = True Then
            MessageBox.Show("Cannot set a span as the end of fiber...", "Error", MessageBoxButtons.OK)
            Exit Sub
        End If

        If Flags.EOF Then
            Flags.EOF = False
        Else
            ' clear span eof and receive flags
            For Each e In ParentTrace.Events.Collection
                e.Flags.EOF = False
                e.Flags.Receive = False
            Next
            Flags.EOF = True
        End If


        ParentTrace.Save()

        Dim fPath As String = ParentTrace.FilePath

        Call frmMain.ClearTraces()
        Call frmMain.LoadTelcordiaTraceFromPath(fPath)
    End Sub

    ''' <summary>
    ''' Recomputes Loss through frmMain.CalculateSpliceLoss for this Index and classifies splitters,
    ''' trying the 2/5/8 scheme before the 3/6/9 one, each in 3 dB bands. E.g. Loss 9.5 with
    ''' PON_2_5_8 gives 8 (below 11); with only PON_3_6_9 it also gives 8 (below 12); Loss 2.5 with
    ''' only PON_3_6_9 counts as no splitter.
    ''' </summary>
    Public Sub RecalculateLoss()
        Dim e As String = ""
        Loss = frmMain.CalculateSpliceLoss(Index, e)

        If Loss >= 2 And ParentTrace.PON_2_5_8 Then
            Flags.PON_2_5_8 = True
            Flags.PON_3_6_9 = False
            If Loss < 5 Then
                SplitterCount = 2
            ElseIf Loss < 8 Then
                SplitterCount = 4
            ElseIf Loss < 11 Then
                SplitterCount = 8
            ElseIf Loss < 14 Then
                SplitterCount = 16
            Else
                SplitterCount = 32
            End If
        ElseIf Loss >= 3 And ParentTrace.PON_3_6_9 Then
            Flags.PON_2_5_8 = False
            Flags.PON_3_6_9 = True
            If Loss < 6 Then
                SplitterCount = 2
            ElseIf Loss < 9 Then
                SplitterCount = 4
            ElseIf Loss < 12 Then
                SplitterCount = 8
            ElseIf Loss < 15 Then
                SplitterCount = 16
            Else
                SplitterCount = 32
            End If
        Else
            Flags.PON_2_5_8 = False
            Flags.PON_3_6_9 = False
            SplitterCount = 0
        End If

        ParentTrace.Save()

        Dim fPath As String = ParentTrace.FilePath

        Call frmMain.ClearTraces()
        Call frmMain.LoadTelcordiaTraceFromPath(fPath)
    End Sub

    ''' <summary>
    ''' Walks frmMain's primary trace in collection order and returns the event after the one whose
    ''' Index matches; Nothing when this event is last or absent.
    ''' </summary>
    Public Function GetNextEvent() As OTDR_Event_Class
        Dim e As OTDR_Event_Class, FoundFlag As Boolean = False

        For Each e In frmMain.OTDR.Graph.PrimaryTrace.Events.Collection

            If FoundFlag Then
                Return e
            End If

            If e.Index = Index Then
                FoundFlag = True
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the event just before the match; Nothing when this event is first, since PriorEvent
    ''' is still unset, or when Index is absent.
    ''' </summary>
    Public Function GetPriorEvent() As OTDR_Event_Class
        Dim e As OTDR_Event_Class, PriorEvent As OTDR_Event_Class = Nothing

        For Each e In frmMain.OTDR.Graph.PrimaryTrace.Events.Collection
            If e.Index = Index Then
                Return PriorEvent
            Else
                PriorEvent = e
            End If
        Next

        Return Nothing
    End Function
End Class
