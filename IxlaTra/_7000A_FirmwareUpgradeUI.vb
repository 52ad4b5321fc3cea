''' <summary>
''' Opened only from the firmware upgrade, which this version does not reach (see README.md): a
''' plain window that reports no outcome.
''' </summary>
Public Class _7000A_FirmwareUpgradeUI
    Inherits Form

    Public ClosingMessage As String = ""

End Class
