' Stand-in for the outside FileDialogExtender library, a Win32 hook on the file dialogs' window
' messages. There is no such hook under Mono, so it takes the messages and leaves the dialogs as they are.
Namespace FileDialogExtender

    Public Class FileDialogExtender

        Public Sub WndProc(ByRef m As System.Windows.Forms.Message)
        End Sub

    End Class

End Namespace
