''' <summary>
''' frmMain's default instance, which the program's classes reach as frmMain, shown as the start
''' shows it. The test runner has no instrument, so the connection timer is stopped before the
''' first Show: the connection thread would otherwise scan the machine's serial ports during tests.
''' Handlers run in WinForms' synchronization context, as on the program's UI thread; Answer runs
''' one whose modal dialogs a timer answers.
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

    ''' <summary>
    ''' Runs a handler whose modal dialogs a timer answers from inside their loop: a file dialog
    ''' gets fileName in its editable name box, and each dialog's accept button is pressed.
    ''' Returns each dialog's title and, for a message box, its text (Mono keeps it in msgbox_text).
    ''' </summary>
    Friend Function Answer(handler As Action, Optional fileName As String = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).FirstOrDefault(Function(f) f.Modal And f.Visible)
                If dialog Is Nothing Then Return
                ' A dialog that will not take the answer is closed, so the test fails instead of hanging.
                If seen.Count > 5 Then dialog.Close() : Return
                Dim text = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                seen.Add(dialog.Text & If(text Is Nothing, "", ": " & CStr(text.GetValue(dialog))))
                If text Is Nothing Then dialog.Controls.OfType(Of Windows.Forms.ComboBox)().First(Function(c) c.GetType() Is GetType(Windows.Forms.ComboBox) And c.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown).Text = fileName
                CType(dialog.AcceptButton, Windows.Forms.Button).PerformClick()
            End Sub
        timer.Start()
        handler()
        timer.Stop()
        Return seen
    End Function

End Module
