''' <summary>
''' The kinds of event that OTDR_Events_Class.AddEvent can add to a trace.
''' </summary>
Public Enum EventTypes As Integer
    REFLECTION
    SPLICE
End Enum
