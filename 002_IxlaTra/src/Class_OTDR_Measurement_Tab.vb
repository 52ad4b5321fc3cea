''' <summary>
''' The Measurements sub-tab: the cursor measurements of the primary trace.
''' </summary>
Public Class Class_OTDR_Measurement_Tab

    Public Sub UpdateFromTrace(ByRef Trace As OTDR_Trace_Class)
    End Sub

    Public Sub Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
    End Sub

End Class
