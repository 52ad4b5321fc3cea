''' <summary>
''' OldLTSFile holds three measurement slots, indexes 0 to 2, which start as Nothing; each records
''' validity, wavelength, value and flags.
''' </summary>
Public Class OldLTSFileMeasurement

    Public Valid As Boolean
    Public Wavelength As Integer
    Public Measurement As Double
    Public dBm As Boolean
    Public Positive As Boolean
    Public AutoTest As Boolean
    Public OverRange As Boolean

End Class

Public Class OldLTSFile

    Public Measurement(2) As OldLTSFileMeasurement

End Class
