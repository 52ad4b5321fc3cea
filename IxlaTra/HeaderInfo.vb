''' <summary>
''' Holds a test job's header text as public strings that callers read and set directly. Unlike
''' HeaderClass, it adds JobNumber and JobID, is not marked Serializable and has no copy
''' constructor.
''' </summary>
Public Class HeaderInfo

    Public JobNumber As String
    Public Company As String
    Public Customer As String
    Public JobID As String
    Public TestDate As String
    Public ModelNumber As String
    Public SerialNumber As String
    Public CableID As String
    Public FiberID As String
    Public OperatorName As String
    Public FiberType As String
    Public CableType As String
    Public LocationFrom As String
    Public LocationTo As String
    Public Notes As String

    ''' <summary>
    ''' Every field is reset to an empty string, so a new instance holds no Nothing values.
    ''' </summary>
    Public Sub Clear()
        JobNumber = ""
        Company = ""
        Customer = ""
        JobID = ""
        TestDate = ""
        ModelNumber = ""
        SerialNumber = ""
        CableID = ""
        FiberID = ""
        OperatorName = ""
        FiberType = ""
        CableType = ""
        LocationFrom = ""
        LocationTo = ""
        Notes = ""
    End Sub

    ''' <summary>
    ''' Clear is the only place fields get values, so a field added to the class but not to Clear
    ''' starts as Nothing.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

End Class
