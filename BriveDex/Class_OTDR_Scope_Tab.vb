''' <summary>
''' Shows up to two scope images side by side in the main form's two picture boxes, sizing each box
''' to fit its image. Every change to the first image, including a clear, moves the second box to 25
''' pixels past the first box's right edge at the same top. Changes to the second image never move
''' either box.
''' </summary>
Public Class Class_OTDR_Scope_Tab

    Public ScopeImage As PictureBox = frmMain.PictureBox_Scope
    Public ScopeImage2 As PictureBox = frmMain.PictureBox_Scope2

    Public Sub SetImage(ByVal Path As String)
        ' The file is read into memory first, so the bitmap is built from a stream rather than
        ' opened from the path.
        ScopeImage.Image = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(Path)))
        ScopeImage.Size = ScopeImage.Image.Size
        ScopeImage2.Location = New Point(ScopeImage.Location.X + ScopeImage.Size.Width + 25, ScopeImage.Location.Y)
    End Sub

    Public Sub SetImage2(ByVal Path As String)
        ScopeImage2.Image = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(Path)))
        ScopeImage2.Size = ScopeImage2.Image.Size
    End Sub

    Public Sub SetImage(ByRef Image As Bitmap)
        If Image Is Nothing Then
            Me.ClearImage()
        Else
            ScopeImage.Image = Image
            ScopeImage.Size = ScopeImage.Image.Size
            ScopeImage2.Location = New Point(ScopeImage.Location.X + ScopeImage.Size.Width + 25, ScopeImage.Location.Y)
        End If

    End Sub

    Public Sub SetImage2(ByRef Image As Bitmap)
        If Image Is Nothing Then
            Me.ClearImage2()
        Else
            ScopeImage2.Image = Image
            ScopeImage2.Size = ScopeImage2.Image.Size
        End If
    End Sub

    Public Sub ClearImage()
        ScopeImage.Image = Nothing
        ' With no image the box falls back to 200 by 180 pixels, which puts the second box at X +
        ' 225.
        ScopeImage.Size = New Size(200, 180)
        ScopeImage2.Location = New Point(ScopeImage.Location.X + ScopeImage.Size.Width + 25, ScopeImage.Location.Y)
    End Sub

    Public Sub ClearImage2()
        ScopeImage2.Image = Nothing
        ScopeImage2.Size = New Size(200, 180)
    End Sub


End Class
