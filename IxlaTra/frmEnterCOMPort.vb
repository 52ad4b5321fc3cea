''' <summary>
''' Asks which serial port to use (frmMain.DownloadLTS1500Files): ListBox1 lists the ports.
''' </summary>
Public Class frmEnterCOMPort
    Inherits Form

    Friend WithEvents ListBox1 As New ListBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        Text = "Select COM Port"
        ListBox1.SetBounds(12, 12, 200, 120)
        btnOK.Text = "OK"
        ' Each button carries a DialogResult, so clicking it closes the dialog with that result;
        ' AcceptButton and CancelButton below map Enter and Esc to the same buttons.
        btnOK.DialogResult = DialogResult.OK
        btnOK.SetBounds(56, 140, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.SetBounds(137, 140, 75, 23)
        AcceptButton = btnOK
        CancelButton = btnCancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(224, 175)
        Controls.AddRange(New Control() {ListBox1, btnOK, btnCancel})
    End Sub

    Private Sub frmEnterCOMPort_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The list is rebuilt at each load. With no ports present nothing is selected, so
        ' SelectedItem stays Nothing after OK.
        ListBox1.Items.Clear()
        ListBox1.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0
    End Sub

End Class
