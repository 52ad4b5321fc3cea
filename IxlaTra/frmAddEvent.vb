''' <summary>
''' Add Event (frmMain.AddNewEvent): the user picks the event type, checks the distance that the
''' active cursor gave, and the event is added to the primary trace at the nearest data point.
''' </summary>
Public Class frmAddEvent
    Inherits Form

    Friend WithEvents lblLocation As New Label
    Friend Shadows WithEvents Location As New TextBox
    Friend WithEvents lblUnit As New Label
    Friend WithEvents lblType As New Label
    Friend WithEvents cboType As New ComboBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        lblType.Text = "Type"
        lblType.SetBounds(12, 15, 60, 20)
        cboType.DropDownStyle = ComboBoxStyle.DropDownList
        cboType.Items.AddRange(New Object() {"Reflection", "Splice"})
        cboType.SelectedIndex = EventTypes.REFLECTION
        cboType.SetBounds(80, 12, 120, 21)
        lblLocation.Text = "Location"
        lblLocation.SetBounds(12, 45, 60, 20)
        Location.SetBounds(80, 42, 90, 20)
        lblUnit.SetBounds(175, 45, 30, 20)
        btnOK.Text = "OK"
        btnOK.SetBounds(44, 78, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(125, 78, 75, 23)
        AcceptButton = btnOK
        CancelButton = btnCancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(215, 112)
        Controls.AddRange(New Control() {lblType, cboType, lblLocation, Location, lblUnit, btnOK, btnCancel})
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim trace As OTDR_Trace_Class = frmMain.OTDR.Graph.PrimaryTrace
        Dim distance As Double
        If trace Is Nothing OrElse Not Double.TryParse(Location.Text, distance) Then
            MessageBox.Show(My.Resources.str_Invalid_Entry_Detected, "Error", MessageBoxButtons.OK)
            Exit Sub
        End If
        ' The point list holds distances in the current unit, as the Location box does.
        Dim points = trace.ZedGraph.PointList
        Dim index As Integer = 0
        For i As Integer = 1 To points.Count - 1
            If Math.Abs(points(i).X - distance) < Math.Abs(points(index).X - distance) Then index = i
        Next
        Hide()
        trace.Events.AddEvent(cboType.SelectedIndex, index)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Hide()
    End Sub

End Class
