Imports System.IO
Imports System.ComponentModel

Module System_Drawing_Bitmap_Extensions
    ''' <summary>
    ''' Extends system.drawing.bitmap to include a method to convert to byte array.
    ''' </summary>
    ''' <param name="bmp">A reference to the current instance object.</param>
    ''' <returns>A byte array from the bitmap in bmp.</returns>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToByteArray(ByRef bmp As Bitmap) As Byte()
        Dim ms As New MemoryStream()
        ' Saves in the format the image was decoded from, so the bytes keep that encoding.
        ' An image built in memory has no encoder for its raw format, so it is saved as BMP.
        Dim fmt As System.Drawing.Imaging.ImageFormat = bmp.RawFormat
        If fmt.Guid = System.Drawing.Imaging.ImageFormat.MemoryBmp.Guid Then fmt = System.Drawing.Imaging.ImageFormat.Bmp
        bmp.Save(ms, fmt)
        Dim result As Byte() = ms.ToArray()
        Return result
    End Function

    ''' <summary>
    ''' Extends system.drawing.bitmap to include a method to set bitmap from byte array.
    ''' </summary>
    ''' <param name="b">A reference to the instance object.</param>
    ''' <param name="data">A Byte array to convert to bitmap.</param> 
    ''' <returns>A Bitmap object from the Byte array in data.</returns>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <System.Runtime.CompilerServices.Extension()>
    Public Function FromByteArray(ByRef b As Bitmap, ByRef data As Byte()) As Bitmap
        Try
            'Prepare //
            Dim path As String = IO.Path.GetTempFileName()
            IO.File.WriteAllBytes(path, data)
            ' FromFile locks the file until disposed; copying into a new Bitmap lets the lock be
            ' released so the Delete can succeed.
            Using img As Image = Image.FromFile(path)
                b = New Bitmap(img)
            End Using
            'Clean up //
            IO.File.Delete(path)
        Catch ex As Exception
            ' Error in conversion //
        End Try
        ' On any failure b is returned as it was passed in.
        Return b
    End Function
End Module
