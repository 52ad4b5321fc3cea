''' <summary>
''' Opened only from a part that this version does not reach (see README.md): a plain window.
''' </summary>
Public Class frmOSAHeader
    Inherits Form

End Class
