''' <summary>
''' On load, sizes the splash form to exactly frmMain's branded splash image and paints that image
''' as the background of its layout panel.
''' </summary>
Public NotInheritable Class SplashScreen

    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim width = frmMain.BrandedSplashImage.Size.Width
        Dim height = frmMain.BrandedSplashImage.Size.Height
        Me.Size = New Size(width, height)

        MainLayoutPanel.BackgroundImage = frmMain.BrandedSplashImage
    End Sub

End Class
