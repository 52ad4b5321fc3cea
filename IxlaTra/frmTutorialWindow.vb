''' <summary>
''' Opened only from a part that this version does not reach (see README.md): a plain window.
''' </summary>
Public Class frmTutorialWindow
    Inherits Form

End Class
