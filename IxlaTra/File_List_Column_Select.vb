''' <summary>
''' Lets the user choose which of five file-list columns are enabled: on load, each checkbox takes
''' its value from a matching boolean in My.Settings. On the Save click, each setting is written
''' back from its checkbox, this form closes, and frmMain.FileList_Refresh is called.
''' </summary>
Public Class File_List_Column_Select

    Private Sub File_List_Column_Select_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Each checkbox mirrors one setting, and the Else branches set it explicitly, so a box
        ' starts unchecked whenever its setting is False.
        If My.Settings.ColumnEnabled_Date = True Then
            CheckBox_FileListColumnSelect_Date.Checked = True
        Else
            CheckBox_FileListColumnSelect_Date.Checked = False
        End If
        If My.Settings.ColumnEnabled_Range = True Then
            CheckBox_FileListColumnSelect_Range.Checked = True
        Else
            CheckBox_FileListColumnSelect_Range.Checked = False
        End If
        If My.Settings.ColumnEnabled_Wavelength = True Then
            CheckBox_FileListColumnSelect_Wavelength.Checked = True
        Else
            CheckBox_FileListColumnSelect_Wavelength.Checked = False
        End If
        If My.Settings.ColumnEnabled_PulseWidth = True Then
            CheckBox_FileListColumnSelect_PulseWidth.Checked = True
        Else
            CheckBox_FileListColumnSelect_PulseWidth.Checked = False
        End If
        If My.Settings.ColumnEnabled_Pass = True Then
            CheckBox_FileListColumnSelect_Pass.Checked = True
        Else
            CheckBox_FileListColumnSelect_Pass.Checked = False
        End If

    End Sub

    Private Sub Button_FileListColumnSelect_Save_Click(sender As Object, e As EventArgs) Handles Button_FileListColumnSelect_Save.Click
        ' Settings change only in this handler, so closing the form any other way leaves all five
        ' values as they were.
        If CheckBox_FileListColumnSelect_Date.Checked = True Then
            My.Settings.ColumnEnabled_Date = True
        Else
            My.Settings.ColumnEnabled_Date = False
        End If
        If CheckBox_FileListColumnSelect_Range.Checked = True Then
            My.Settings.ColumnEnabled_Range = True
        Else
            My.Settings.ColumnEnabled_Range = False
        End If
        If CheckBox_FileListColumnSelect_Wavelength.Checked = True Then
            My.Settings.ColumnEnabled_Wavelength = True
        Else
            My.Settings.ColumnEnabled_Wavelength = False
        End If
        If CheckBox_FileListColumnSelect_PulseWidth.Checked = True Then
            My.Settings.ColumnEnabled_PulseWidth = True
        Else
            My.Settings.ColumnEnabled_PulseWidth = False
        End If
        If CheckBox_FileListColumnSelect_Pass.Checked = True Then
            My.Settings.ColumnEnabled_Pass = True
        Else
            My.Settings.ColumnEnabled_Pass = False
        End If
        Me.Close()
        ' This call comes after all five settings are assigned, so FileList_Refresh sees the new
        ' values; it still runs even though Close was called on the line before.
        frmMain.FileList_Refresh()
    End Sub
End Class
