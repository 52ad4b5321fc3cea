''' <summary>
''' Groups an instrument's model, version, serial port, baud rate and connected flag.
''' </summary>
Public Structure ConnectionStruct
    Public InstrumentModel As String
    Public InstrumentVersion As Integer
    Public PortName As String
    Public BaudRate As Integer
    Public Connected As Boolean
End Structure
