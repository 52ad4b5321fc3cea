''' <summary>
''' Grades each event pass or fail. Thresholds come from a single source per trace: the test
''' standard if one is set, otherwise the trend file data, otherwise the trace's own thresholds.
''' </summary>
Public Class EventAnalysis

    ''' <summary>
    ''' Every event is reset to pass before grading, so earlier failures do not persist. The branch
    ''' order decides the type: for example, a span that is also flagged reflective is graded as a
    ''' span.
    ''' </summary>
    Public Shared Sub RefreshPassFail(ByRef t As OTDR_Trace_Class)

        For Each e As OTDR_Event_Class In t.Events.Collection

            'Set the default pass value
            SetDefaultPass(e)

            If e.Flags.Span Then
                'SPAN event special case
                RefreshPassFail_SpanEvent(e, t)
            ElseIf e.Flags.EOF Then
                'EOF event special case
                RefreshPassFail_EndEvent(e, t)
            ElseIf e.Flags.Reflective Then
                'REFLECTIVE event special case
                RefreshPassFail_ReflectiveEvent(e, t)
            ElseIf e.Flags.TTI_Link Then
                'LINK event special case
                RefreshPassFail_LinkEvent(e, t)
            Else
                'STANDARD event case
                RefreshPassFail_NonReflectiveEvent(e, t)
            End If

        Next

    End Sub

    Private Shared Sub RefreshPassFail_SpanEvent(ByRef e As OTDR_Event_Class, t As OTDR_Trace_Class)

        e.Flags.Pass.Overall = True

    End Sub

    Private Shared Sub RefreshPassFail_EndEvent(ByRef e As OTDR_Event_Class, t As OTDR_Trace_Class)

        e.Flags.Pass.Overall = True

    End Sub

    Private Shared Sub RefreshPassFail_LinkEvent(ByRef e As OTDR_Event_Class, t As OTDR_Trace_Class)

        e.Flags.Pass.Overall = True

    End Sub

    Private Shared Sub RefreshPassFail_ReflectiveEvent(ByRef e As OTDR_Event_Class, t As OTDR_Trace_Class)

        'initialize variables
        Dim CheckLoss As Boolean = False
        Dim CheckReflectance As Boolean = False
        Dim LossThr As Double = 0
        Dim ReflecThr As Double = 0

        ' When a test standard is set, reflectance is never checked, because CheckReflectance
        ' stays False.
        If Not IsNothing(t.TestStandard) Then
            'If we have a standard file assigned we follow those parameters.
            'It can't do both (Test standard / Trend / Thresholds) at the same time. It's a late addition that makes things very messy.

            If t.TestStandard.maxConnectorLoss.Enabled Then
                'If a loss threshold is set also enable it
                CheckLoss = True
                LossThr = t.TestStandard.maxConnectorLoss.Value
            End If

        Else
            'Not Test Std

            If t.TrendData.TrendFile Then
                'If a trend file, check the loss threshold from the trend file and the reflectance threshold from the file thresholds, not the trend file.

                'If a loss threshold is set also enable it
                If t.TrendData.ConnectorLossEnabled Then
                    ' In a trend file, loss uses the trend limit while reflectance still uses the
                    ' trace thresholds.
                    CheckLoss = True
                    LossThr = t.TrendData.ConnectorLossMax
                End If

                'If a reflectance threshold is set also enable it
                If t.Thresholds.Reflectance.Enabled And t.Thresholds.Reflectance.Valid Then
                    CheckReflectance = True
                    ReflecThr = t.Thresholds.Reflectance.Value
                End If
            Else
                'Not a Trend file, not a teststandard file

                'If a loss threshold is set also enable it
                If t.Thresholds.ConnectorLoss.Enabled And t.Thresholds.ConnectorLoss.Valid Then
                    CheckLoss = True
                    LossThr = t.Thresholds.ConnectorLoss.Value
                End If

                'If a reflectance threshold is set also enable it
                If t.Thresholds.Reflectance.Enabled And t.Thresholds.Reflectance.Valid Then
                    CheckReflectance = True
                    ReflecThr = t.Thresholds.Reflectance.Value
                End If

            End If
        End If

        'If the thresholds are set, compare the values.
        If CheckLoss AndAlso e.Loss > LossThr Then
            ' The test is strict: a loss exactly equal to the threshold passes.
            e.Flags.Pass.Overall = False
            e.Flags.Pass.Loss = False
        End If

        'If the thresholds are set, compare the values.
        If CheckReflectance AndAlso e.Reflectance > ReflecThr Then
            ' Reflectance values are negative, so "greater" means stronger. With a threshold of
            ' -45 dB, an event at -40 dB fails.
            e.Flags.Pass.Overall = False
            e.Flags.Pass.Reflectance = False
        End If

    End Sub

    Private Shared Sub RefreshPassFail_NonReflectiveEvent(ByRef e As OTDR_Event_Class, t As OTDR_Trace_Class)

        'initialize variables
        Dim CheckLoss As Boolean = False
        Dim SplLossThr As Double = 0

        'If we have a standard file assigned
        'If a loss threshold is set also enable it
        'It can't do both (Test standard / Trend / Thresholds) at the same time. It's a late addition that makes things very messy.

        If Not IsNothing(t.TestStandard) Then

            ' Non-reflective events are graded on loss only, against splice limits.
            If t.TestStandard.maxSpliceLoss.Enabled Then
                CheckLoss = True
                SplLossThr = t.TestStandard.maxSpliceLoss.Value
            End If

        Else

            If t.TrendData.TrendFile Then

                ' In a trend file, the splice limit applies only when ConnectorLossEnabled is set.
                If t.TrendData.ConnectorLossEnabled Then
                    CheckLoss = True
                    SplLossThr = t.TrendData.SpliceLossMax
                End If

            Else

                ' Enabled and Valid are both tested here, as in the reflective branch.
                If t.Thresholds.SpliceLoss.Enabled And t.Thresholds.SpliceLoss.Valid Then
                    CheckLoss = True
                    SplLossThr = t.Thresholds.SpliceLoss.Value
                End If

            End If

        End If

        'If the thresholds are set, compare the values.
        If CheckLoss AndAlso e.Loss > SplLossThr Then
            e.Flags.Pass.Overall = False
            e.Flags.Pass.Loss = False
        End If

    End Sub

    Private Shared Sub SetDefaultPass(ByRef e As OTDR_Event_Class)

        e.Flags.Pass.Overall = True
        ' Link is reset even though no branch here ever sets it to False.
        e.Flags.Pass.Link = True
        e.Flags.Pass.Loss = True
        e.Flags.Pass.Reflectance = True

    End Sub

End Class
