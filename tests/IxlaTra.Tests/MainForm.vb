''' <summary>
''' frmMain's default instance, which the program's classes reach as frmMain, shown as the start
''' shows it. The test runner has no instrument, so the connection timer is stopped before the
''' first Show: the connection thread would otherwise scan the machine's serial ports during tests.
''' </summary>
Friend Module MainForm

    Friend ReadOnly Property Main As frmMain
        Get
            Dim form = IxlaTra.My.MyProject.Forms.frmMain
            If Not form.Visible Then
                form.ConnectionManagerTimer.Enabled = False
                form.Show()
            End If
            Return form
        End Get
    End Property

End Module
