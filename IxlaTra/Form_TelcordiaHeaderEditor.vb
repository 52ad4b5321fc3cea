Imports System.IO

Public Class Form_TelcordiaHeaderEditor
    Public HeaderFile As String

    ' Form Load
    Private Sub frmHeader_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Refresh fields

        If frmMain.OTDR.Graph.PrimaryTrace IsNot Nothing AndAlso
            frmMain.OTDR.Graph.PrimaryTrace.FilePath IsNot Nothing AndAlso
            IO.File.Exists(frmMain.OTDR.Graph.PrimaryTrace.FilePath) Then
            ' Fields are filled only when the primary trace's file exists; otherwise they keep
            ' their designer values.
            LoadHeader(frmMain.OTDR.Graph.PrimaryTrace.FilePath)
        End If
    End Sub

    Sub LoadHeader(ByVal FilePath As String)
        ' Refresh fields
        txtCableId.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.CableID
        txtCableType.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.CableType
        txtCompany.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.Company
        txtJobID.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.JobID
        txtCustomer.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.Customer
        txtFiberID.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.FiberID
        txtFiberType.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.FiberType
        txtheadernotes.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.Notes
        txtLocationFrom.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.LocationFrom
        txtLocationTo.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.LocationTo
        txtOperator.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.OperatorName
        txtTestDate.Text = frmMain.OTDR.Graph.PrimaryTrace.Header.TestDate

    End Sub

    ''' <summary>
    ''' Loads a fresh copy of the file from disk, overwrites its header with the form fields and
    ''' writes it back. If Load fails, the file is left as it was and no message is shown.
    ''' </summary>
    Public Sub SaveHeader(ByVal FilePath As String)

        ' Try to load
        Dim trace As New OTDR_Trace_Class(FilePath)
        ' Apply Header
        If trace.Load Then
            ApplyHeaderToTrace(trace)
            trace.Save()
        End If
    End Sub

    Private Sub ApplyHeaderToTrace(ByRef trace As OTDR_Trace_Class)

        ' Write to the header structure
        trace.Header.TestDate = txtTestDate.Text
        trace.Header.OperatorName = txtOperator.Text
        ' Cable and fiber IDs are written only when this trace is the primary trace, so in a mass
        ' apply every other file keeps its own IDs.
        If trace.FilePath = frmMain.OTDR.Graph.PrimaryTrace.FilePath Then
            trace.Header.CableID = txtCableId.Text
        End If
        If trace.FilePath = frmMain.OTDR.Graph.PrimaryTrace.FilePath Then trace.Header.FiberID = txtFiberID.Text
        trace.Header.FiberType = txtFiberType.Text
        trace.Header.CableType = txtCableType.Text
        trace.Header.LocationFrom = txtLocationFrom.Text
        trace.Header.LocationTo = txtLocationTo.Text
        trace.Header.Notes = txtheadernotes.Text
        trace.Header.JobID = txtJobID.Text
        trace.Header.Customer = txtCustomer.Text
        trace.Header.Company = txtCompany.Text

    End Sub
    ' Save Changes
    Private Sub btnSaveChanges_Click(sender As Object, e As EventArgs) Handles btnSaveChanges.Click
        With frmMain.OTDR.Graph
            ' Updating the in-memory primary trace first lets the display show the edits.
            ' SaveHeader then writes them through a separate copy loaded from disk.
            ApplyHeaderToTrace(.PrimaryTrace)

            ' Write to disk
            SaveHeader(frmMain.OTDR.Graph.PrimaryTrace.FilePath)
        End With
        Me.Close()
    End Sub


    ' Cancel button click 
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.Close()
    End Sub

    ' Apply to folder button
    Private Sub BtnApplyToFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnApplyToFolder.Click
        ' Answering No leaves both the primary trace and the files untouched.
        If MessageBox.Show(My.Resources.str_Are_you_sure_you_want_to_apply_this_header_info_to_all_files_in_same_directory, My.Resources.str_Confirm_mass_header_change, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

        ' Get the selected trace (the one active in display)
        With frmMain.OTDR.Graph
            ' Write to the header structure
            ApplyHeaderToTrace(.PrimaryTrace)

            ' Process all files in the list
            ' item.Name holds the file path. The list can include the primary trace, which
            ' then also gets its cable and fiber IDs. A file that fails is reported and the
            ' loop goes on with the next one.
            For Each item As ListViewItem In frmMain.ListView_FileList.Items
                Try
                    If File.Exists(item.Name) Then SaveHeader(item.Name)
                Catch ex As Exception
                    MessageBox.Show(item.Name & Environment.NewLine & ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next

        End With
        Me.Close()

    End Sub

    ' Apply to selection button
    Private Sub BtnApplyToSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnApplyToSelection.Click
        ' Checked before the confirmation so the user is never asked to confirm an empty batch.
        If frmMain.ListView_FileList.SelectedItems.Count = 0 Then
            MessageBox.Show(My.Resources.str_No_traces_are_selected_in_the_file_list, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If MessageBox.Show(My.Resources.str_Are_you_sure_you_want_to_apply_this_header_to_all_selected_files, My.Resources.str_Confirm_mass_header_change, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

        ' Get the selected trace (the one active in display)
        With frmMain.OTDR.Graph
            ' Write to the header structure
            ApplyHeaderToTrace(.PrimaryTrace)

            ' Process all selected files in the list
            ' Same rules as the folder apply: missing files are skipped and a file that fails
            ' is reported while the remaining ones are still processed.
            For Each item As ListViewItem In frmMain.ListView_FileList.SelectedItems
                Try
                    If File.Exists(item.Name) Then SaveHeader(item.Name)
                Catch ex As Exception
                    MessageBox.Show(item.Name & Environment.NewLine & ex.Message, My.Resources.str_Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next

        End With
        Me.Close()

    End Sub

    'Form Closed
    Private Sub frmTelcordiaHeader_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Redraws the identification tab so it shows the edited header, whichever button closed
        ' the form.
        frmMain.Tab_Identification.Refresh()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Form_Fiber_ID_Generation.ShowDialog()
    End Sub
End Class
