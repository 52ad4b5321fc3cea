''' <summary>
''' Shows one LTS file's measurements in the main form's LTS grid. Each SetFile overload and Refresh
''' replace the stored file, then rebuild the grid; Refresh takes the file from the primary trace,
''' or clears it when there is no trace.
''' </summary>
Public Class Class_OTDR_LTS_Tab
    Public File As Class_LTS_File = Nothing

    Public Sub SetFile(path As String)
        File = New Class_LTS_File(path)
        UpdateTable()
    End Sub

    Public Sub SetFile(ByRef f As Class_LTS_File)
        File = f
        UpdateTable()
    End Sub

    Public Sub UpdateTable()

        ' Cleared first, so with no file the grid stays empty.
        frmMain.DataGridView_LTS.Rows.Clear()

        If File IsNot Nothing Then

            For a As Integer = 0 To 3
                ' Only slots 0 to 3 are read, and a slot with zero wavelength adds no row.
                If File.measurements(a).wavelength <> 0 Then
                    frmMain.DataGridView_LTS.Rows.Add(File.measurements(a).wavelength, File.measurements(a).absolute, File.measurements(a).relative, File.measurements(a).reference)
                End If
            Next
        End If
    End Sub

    Public Sub Refresh()
        If frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then File = Nothing Else File = frmMain.OTDR.Graph.PrimaryTrace.LTSFile
        UpdateTable()
        frmMain.Tab_LTS.Refresh()
    End Sub

End Class
