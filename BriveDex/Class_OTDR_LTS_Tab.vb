Public Class Class_OTDR_LTS_Tab
    Public File As Class_LTS_File
    Public Sub New()
        File = Nothing
    End Sub
    Public Sub SetFile(ByVal path As String)
        File = New Class_LTS_File(path)
        UpdateTable()
    End Sub
    Public Sub SetFile(ByRef f As Class_LTS_File)
        File = f
        UpdateTable()
    End Sub
    Public Sub UpdateTable()
        ' Rows are cleared before the Nothing check, so a missing file leaves the grid empty
        ' instead of showing stale rows.
        frmMain.DataGridView_LTS.Rows.Clear()
        If File Is Nothing Then Exit Sub
        ' Only slots 0 to 3 are read, so measurements needs at least four entries; a slot whose
        ' wavelength is 0 is unused and gets no row.
        For i As Integer = 0 To 3
            If File.measurements(i).wavelength = 0 Then
                Continue For
            Else
                frmMain.DataGridView_LTS.Rows.Add(File.measurements(i).wavelength, File.measurements(i).absolute, File.measurements(i).relative, File.measurements(i).reference)
            End If
        Next
    End Sub
    Public Sub Refresh()
        ' The tab follows the graph's primary trace, and having no trace empties the grid.
        If frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then
            File = Nothing
        Else
            File = frmMain.OTDR.Graph.PrimaryTrace.LTSFile
        End If
        UpdateTable()

        frmMain.Tab_LTS.Refresh()
    End Sub
End Class
