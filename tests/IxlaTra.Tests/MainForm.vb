''' <summary>
''' frmMain's default instance, which the program's classes reach as frmMain, shown as the start
''' shows it. The test runner has no instrument, so the connection timer is stopped before the
''' first Show: the connection thread would otherwise scan the machine's serial ports during tests.
''' Handlers run in WinForms' synchronization context, as on the program's UI thread.
''' </summary>
Friend Module MainForm

    Friend ReadOnly Property Main As frmMain
        Get
            ' The program's UI thread runs in WinForms' context, so the file list scan's
            ' RunWorkerCompleted comes back to it (through DoEvents), not to a pool thread.
            If TypeOf Threading.SynchronizationContext.Current IsNot System.Windows.Forms.WindowsFormsSynchronizationContext Then
                Threading.SynchronizationContext.SetSynchronizationContext(New System.Windows.Forms.WindowsFormsSynchronizationContext())
            End If
            Dim form = IxlaTra.My.MyProject.Forms.frmMain
            If Not form.Visible Then
                form.ConnectionManagerTimer.Enabled = False
                form.Show()
            End If
            Return form
        End Get
    End Property

End Module
