''' <summary>
''' Holds one link's ORL, loss, attenuation and length, a pass flag for each of these four, and its
''' span start and end.
''' </summary>
Public Class OTDR_Link_Class
    Public ORL As Double
    Public Loss As Double
    Public Att As Double
    Public Length As Double
    Public DistanceInKilometers As Double

    Public ORLPass As Boolean
    Public LossPass As Boolean
    Public LengthPass As Boolean
    Public AttPass As Boolean

    Public SpanStart As Integer
    Public SpanEnd As Integer

End Class
