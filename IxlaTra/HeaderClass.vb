''' <summary>
''' Holds fourteen free-text descriptive fields and is marked Serializable so it can go through .NET
''' serialization. The parameterless constructor starts every field as an empty string through
''' ClearAll, while the copy constructor takes each field from another instance.
''' </summary>
<Serializable()>
Public Class HeaderClass

    Public Description As String
    Public Company As String
    Public TestDate As String
    Public Customer As String
    Public Serial As String
    Public Model As String
    Public OperatorName As String

    Public CableID As String
    Public FiberID As String
    Public FiberType As String
    Public CableType As String
    Public LocationFrom As String
    Public LocationTo As String
    Public Notes As String

    ''' <summary>
    ''' Every field is reset here to an empty string, so after New none of them is Nothing.
    ''' </summary>
    Public Sub ClearAll()
        Description = ""
        Company = ""
        TestDate = ""
        Customer = ""
        Serial = ""
        Model = ""
        OperatorName = ""
        CableID = ""
        FiberID = ""
        FiberType = ""
        CableType = ""
        LocationFrom = ""
        LocationTo = ""
        Notes = ""
    End Sub

    ''' <summary>
    ''' Calling ClearAll here gives a fresh header empty strings, whereas the copy constructor
    ''' carries over any Nothing its source holds.
    ''' </summary>
    Public Sub New()
        ClearAll()
    End Sub

    ' Copy constructor.
    Public Sub New(ByVal original As HeaderClass)

        ' Strings are immutable, so sharing the references works like a copy; passing Nothing as
        ' original makes this line throw a NullReferenceException.
        Description = original.Description
        Company = original.Company
        TestDate = original.TestDate
        Customer = original.Customer
        Serial = original.Serial
        Model = original.Model
        OperatorName = original.OperatorName
        CableID = original.CableID
        FiberID = original.FiberID
        FiberType = original.FiberType
        CableType = original.CableType
        LocationFrom = original.LocationFrom
        LocationTo = original.LocationTo
        Notes = original.Notes
    End Sub

End Class
