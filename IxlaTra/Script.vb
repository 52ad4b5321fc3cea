''' <summary>
''' Holds a main script text, three sub texts and an untyped RunScript array.
''' </summary>
Public Class Script

    Public ScriptText As String
    Public Sub1Text As String
    Public Sub2Text As String
    Public Sub3Text As String
    Public RunScript() As Object

End Class
