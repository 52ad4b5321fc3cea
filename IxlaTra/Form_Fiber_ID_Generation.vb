''' <summary>
''' Opened only from a part that this version does not reach (see README.md): a plain window.
''' </summary>
Public Class Form_Fiber_ID_Generation
    Inherits Form

End Class
