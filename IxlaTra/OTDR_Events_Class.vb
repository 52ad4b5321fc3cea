''' <summary>
''' Keeps a trace's events in a Collection, each added under its data-point index as the key, so a
''' second event at the same index is refused with a message. AddEvent fills a new event with
''' defaults by type and adds it to the parent trace's event collection. It then saves the trace and
''' has frmMain clear and reload traces from its file path. When the primary trace has a PON flag,
''' the loss sets a splitter count in 3 dB bands: 6.5 dB under PON_2_5_8 gives 4.
''' UpdateDistancesFromGraph recomputes kilometres for non-span events.
''' </summary>
Public Class OTDR_Events_Class

    Public Collection As New Collection
    Public ParentTrace As OTDR_Trace_Class

    Public Sub New(ByRef p As OTDR_Trace_Class)
        Me.ParentTrace = p
    End Sub

    Public Sub AddEvent(ByVal EventType As Integer, ByVal LocationIndex As Integer)

        ' Create an event.
        Dim e As New OTDR_Event_Class(ParentTrace)

        ' Set some defaults for a communication loss event.
        If EventType = EventTypes.REFLECTION Then Call AddEvent_Reflection(e, LocationIndex)

        ' Set some defaults for a splice event.
        If EventType = EventTypes.SPLICE Then Call AddEvent_Splice(e, LocationIndex)

        ' We will need this path to reload the traces.
        Dim path As String

        Try
            ' Add the event.
            Me.ParentTrace.Events.Collection.Add(e, e.Index.ToString)
        Catch ex As Exception
            If ex.Message = "Add failed. Duplicate key value supplied." Then
                MessageBox.Show(My.Resources.Resources.str_Failed_adding_event_an_event_already_exists_at_this_location, "Error", MessageBoxButtons.OK)
            Else
                MessageBox.Show(My.Resources.Resources.str_Failed_adding_event_system_message_follows & vbNewLine & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK)
            End If
            Return
        End Try

        ParentTrace.Save()
        path = ParentTrace.FilePath

        ' Reload the traces.
        frmMain.ClearTraces()
        frmMain.LoadTelcordiaTraceFromPath(path)

    End Sub

    '' Add an event type of SPLICE.
    Private Sub AddEvent_Splice(ByRef e As OTDR_Event_Class, ByVal LocationIndex As Integer)

        ' Default data.
        e.dBPerKilometer = 0
        e.DistanceInKilometers = UoM.Convert_FromCurrent_ToKilometers(ParentTrace.ZedGraph.PointList(LocationIndex).X)
        e.Flags.EOF = False
        e.Flags.Pass.Overall = False
        e.Flags.Reflective = False
        e.Flags.Saturated = False
        e.Flags.Span = False
        e.Flags.TTI_Link = False
        e.Index = LocationIndex
        e.Loss = frmMain.CalculateSpliceLoss(e.Index, "")
        e.PropagationTime = frmMain._7000A_GetEventPropagationTime(e.Index)
        e.Reflectance = 0.0
        e.SpanBeginIndex = 0
        e.SpanEndIndex = 0
        e.TwoPoint = 0

        If e.Loss >= 2.0 And frmMain.OTDR.Graph.PrimaryTrace.PON_2_5_8 Then

            e.Flags.PON_2_5_8 = True
            e.Flags.PON_3_6_9 = False

            If e.Loss < 5 Then
                e.SplitterCount = 2
            ElseIf e.Loss < 8 Then
                e.SplitterCount = 4
            ElseIf e.Loss < 11 Then
                e.SplitterCount = 8
            ElseIf e.Loss < 14 Then
                e.SplitterCount = 16
            Else
                e.SplitterCount = 32
            End If

        ElseIf e.Loss >= 3.0 And frmMain.OTDR.Graph.PrimaryTrace.PON_3_6_9 Then

            e.Flags.PON_2_5_8 = False
            e.Flags.PON_3_6_9 = True

            If e.Loss < 6 Then
                e.SplitterCount = 2
            ElseIf e.Loss < 9 Then
                e.SplitterCount = 4
            ElseIf e.Loss < 12 Then
                e.SplitterCount = 8
            ElseIf e.Loss < 15 Then
                e.SplitterCount = 16
            Else
                e.SplitterCount = 32
            End If

        Else

            e.Flags.PON_2_5_8 = False
            e.Flags.PON_3_6_9 = False
            e.SplitterCount = 0

        End If

    End Sub

    '' Add an event type of COMM_LOSS
    Private Sub AddEvent_Reflection(ByRef e As OTDR_Event_Class, ByVal LocationIndex As Integer)

        ' Default data.
        e.dBPerKilometer = 0
        If frmMain.OTDR.Graph.Cursors(0).Active Then
            e.DistanceInKilometers = UoM.Convert_FromCurrent_ToKilometers(frmMain.OTDR.Graph.Cursors(0).Distance)
        Else
            e.DistanceInKilometers = UoM.Convert_FromCurrent_ToKilometers(frmMain.OTDR.Graph.Cursors(1).Distance)
        End If
        e.Flags.EOF = False
        e.Flags.PON_3_6_9 = False
        e.Flags.PON_2_5_8 = False
        e.Flags.Pass.Overall = False
        e.Flags.Reflective = True
        e.Flags.Saturated = False
        e.Flags.Span = False
        e.Flags.TTI_Link = False
        e.Index = LocationIndex
        e.Loss = frmMain.CalculateSpliceLoss(e.Index, "")
        e.PropagationTime = frmMain._7000A_GetEventPropagationTime(e.Index)
        e.Reflectance = 0.0
        e.SpanBeginIndex = 0
        e.SpanEndIndex = 0
        e.TwoPoint = 0

        If e.Loss >= 2.0 And frmMain.OTDR.Graph.PrimaryTrace.PON_2_5_8 Then

            e.Flags.PON_2_5_8 = True
            e.Flags.PON_3_6_9 = False

            If e.Loss < 5 Then
                e.SplitterCount = 2
            ElseIf e.Loss < 8 Then
                e.SplitterCount = 4
            ElseIf e.Loss < 11 Then
                e.SplitterCount = 8
            ElseIf e.Loss < 14 Then
                e.SplitterCount = 16
            Else
                e.SplitterCount = 32
            End If

        ElseIf e.Loss >= 3.0 And frmMain.OTDR.Graph.PrimaryTrace.PON_3_6_9 Then

            e.Flags.PON_2_5_8 = False
            e.Flags.PON_3_6_9 = True

            If e.Loss < 6 Then
                e.SplitterCount = 2
            ElseIf e.Loss < 9 Then
                e.SplitterCount = 4
            ElseIf e.Loss < 12 Then
                e.SplitterCount = 8
            ElseIf e.Loss < 15 Then
                e.SplitterCount = 16
            Else
                e.SplitterCount = 32
            End If

        Else

            e.Flags.PON_2_5_8 = False
            e.Flags.PON_3_6_9 = False
            e.SplitterCount = 0

        End If

    End Sub

    Public Sub UpdateDistancesFromGraph()
        Dim e As OTDR_Event_Class
        Dim d As Double

        For Each e In Collection
            If e.Flags.Span = False Then
                d = ParentTrace.ZedGraph.CurveItem.Points(e.Index).X
                e.DistanceInKilometers = UoM.Convert_FromCurrent_ToKilometers(d)
            End If
        Next
    End Sub

End Class
