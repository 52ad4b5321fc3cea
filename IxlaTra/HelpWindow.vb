''' <summary>
''' Help > Manual: shows the manual page that frmMain.Menu_Help_Help_Click navigates to.
''' </summary>
Public Class HelpWindow
    Inherits Form

    Friend WithEvents WebBrowser1 As New WebBrowser

    Public Sub New()
        Text = "Manual"
        ClientSize = New Size(800, 600)
        WebBrowser1.Dock = DockStyle.Fill
        Controls.Add(WebBrowser1)
    End Sub

End Class
