''' <summary>
''' Holds one trace of 4064 Double samples, a 15-character name and its acquisition settings, with
''' date and time kept both as separate bytes and as a DateTime.
''' </summary>
Public Class NXGNTrace8k

    Public Data(4063) As Double
    Public InternalName(14) As Char
    Public PulseWidth As Byte
    Public Range As Byte
    Public IOR As UInt16
    Public CurrentAverage As UInt16
    Public Averages As UInt16
    Public ZeroOffset As UInt16
    Public Laser As UInt16
    Public Hour As Byte
    Public Minute As Byte
    Public Month As Byte
    Public Day As Byte
    Public Year As Byte
    Public TimeStamp As DateTime

End Class
