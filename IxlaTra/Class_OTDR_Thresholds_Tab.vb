' Builds and draws a tab that shows the pass/fail and detection thresholds of the primary OTDR
' trace in three two-column tables. The constructor lays out the tables and keeps direct
' references to their value cells in Cells. UpdateFromTrace clears those cells and then fills them
' from the trace's test standard, its trend data, or its own thresholds, in that order of
' preference. Each cell write goes through UpdateCell, which invalidates the cell and re-runs
' AutoSize so table positions follow the content widths. Paint draws the tables, and MouseClick
' opens the threshold editor for .SOR traces.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Public Class Class_OTDR_Thresholds_Tab
    '////FULL TAB DESCRIPTION
    '//TABLE DESCRIPTION:
    '//Table_Thresholds

    'TABLES
    Public Tables(3) As My_Table_Class

    ''' <summary>
    ''' TableLeft and TableTop anchor the first column of tables, and Margin is the gap AutoSize
    ''' leaves between tables.
    ''' </summary>
    Private TableLeft As Integer
    Private TableTop As Integer
    Private Margin As Integer

    ''' <summary>
    ''' Shortcuts to the value cells in column 1 of the tables, so UpdateFromTrace can write values
    ''' without indexing rows.
    ''' </summary>
    Public Cells As CellQuickLinks
    Public Structure CellQuickLinks
        Dim ConnectorLoss As My_Table_Cell_Class
        Dim SpliceLoss As My_Table_Cell_Class
        Dim Reflectance As My_Table_Cell_Class
        Dim LinkLoss As My_Table_Cell_Class
        Dim LinkLength As My_Table_Cell_Class
        Dim Attenuation As My_Table_Cell_Class
        Dim EventAttenuation As My_Table_Cell_Class
        Dim SystemORL As My_Table_Cell_Class
        Dim IntegratedORL As My_Table_Cell_Class
        Dim EOF As My_Table_Cell_Class
    End Structure

    Sub New()
        'setup styles:
        Dim Title_Font As New Font("Segoe UI", 10, FontStyle.Bold, GraphicsUnit.Point) 'cell title font
        Dim TextFont As New Font("Segoe UI", 10, FontStyle.Regular, GraphicsUnit.Point) 'cell general text font
        Dim TextFormat As New StringFormat 'for left hand titles
        TextFormat.Alignment = StringAlignment.Near
        TextFormat.LineAlignment = StringAlignment.Center
        Dim ValueFormat As New StringFormat 'for right hand values
        ValueFormat.Alignment = StringAlignment.Center
        ValueFormat.LineAlignment = StringAlignment.Center
        Dim HeaderBrush As New SolidBrush(Color.FromArgb(255, 220, 220, 220)) 'header background col
        Dim TitleBrush As New SolidBrush(Color.FromArgb(255, 200, 200, 200)) 'general cell backcol
        Dim ValueBrush As New SolidBrush(Color.White) 'edit cell background col
        ' Only the header uses the centred ValueFormat; title cells and value cells both use the
        ' left-aligned TextFormat.
        Dim HeaderStyle As New My_Table_Cell_Style_Class(HeaderBrush, Title_Font, ValueFormat) 'combine cell style
        Dim TextStyle As New My_Table_Cell_Style_Class(TitleBrush, TextFont, TextFormat) 'combine cell style
        Dim ValueStyle As New My_Table_Cell_Style_Class(ValueBrush, TextFont, TextFormat) 'combine cell style
        Dim setup As My_Table_Setup_Class
        Dim columnwidths() As Integer
        Dim rowheights() As Integer
        Dim RowHeight As Integer = 19

        'Event pass/fail thresholds table
        TableLeft = 15
        TableTop = 15
        Margin = 15

        columnwidths = {90, 130}
        rowheights = {RowHeight, RowHeight, RowHeight, RowHeight, RowHeight}
        setup = New My_Table_Setup_Class(HeaderStyle, TextStyle, ValueStyle, TableLeft, TableTop, 2, 4, columnwidths, rowheights)
        Tables(0) = New My_Table_Class(setup)
        ' The order of these titles fixes the row each Cells link points at below: splice 0,
        ' connector 1, reflectance 2, attenuation 3.
        Dim ptf_titles() As String = {My.Resources.str_Splice_loss_must_be_less_than, My.Resources.str_Connector_loss_must_be_less_than, My.Resources.str_Reflectance_must_be_less_than, "Attenuation must be less than"}
        Tables(0).SetHeaderText(My.Resources.str_Event_Pass_Fail_Thresholds)
        Tables(0).SetColumnTexts(0, ptf_titles)
        'Pass/fail thresholds table
        columnwidths = {90, 130}
        rowheights = {RowHeight, RowHeight, RowHeight, RowHeight, RowHeight}
        ' This is a first placement only, one row height (19 px) right of table 0; AutoSize later
        ' moves it to Margin (15 px) instead.
        setup = New My_Table_Setup_Class(HeaderStyle, TextStyle, ValueStyle, Tables(0).settings.Right + RowHeight, TableTop, 2, 4, columnwidths, rowheights)
        Tables(1) = New My_Table_Class(setup)
        ' Rows are length 0, loss 1, system ORL 2 and attenuation 3, matching the Cells links
        ' assigned to Tables(1) in New.
        Dim link_ptf_titles() As String = {My.Resources.str_Link_length_must_be_less_than, My.Resources.str_Link_loss_must_be_less_than, My.Resources.str_Sys_ORL_must_be_greater_than, My.Resources.str_Link_attenuation_must_be_less_than}
        Tables(1).SetHeaderText(My.Resources.str_Link_Pass_Fail_Thresholds)
        Tables(1).SetColumnTexts(0, link_ptf_titles)

        'Connector/End Table
        columnwidths = {90, 130}
        rowheights = {RowHeight, RowHeight}
        ' Placed below Tables(1), not table 0, so the detection table sits under whichever table
        ' is taller only if that is Tables(1).
        setup = New My_Table_Setup_Class(HeaderStyle, TextStyle, ValueStyle, TableLeft, Tables(1).settings.Bottom + RowHeight, 2, 1, columnwidths, rowheights)
        Tables(2) = New My_Table_Class(setup)
        Dim detection_titles() As String = {My.Resources.str_End_of_fiber_if_loss_greater_than}
        Tables(2).SetHeaderText(My.Resources.str_Detection_Thresholds)
        Tables(2).SetColumnTexts(0, detection_titles)

        'auto size & position the tables 
        AutoSize()

        'get cell links:
        Cells.SpliceLoss = Tables(0).cells(1)(0)
        Cells.ConnectorLoss = Tables(0).cells(1)(1)
        Cells.Reflectance = Tables(0).cells(1)(2)
        Cells.EventAttenuation = Tables(0).cells(1)(3)

        ' Column 1 holds the editable values; column 0 holds the titles set by SetColumnTexts.
        Cells.LinkLength = Tables(1).cells(1)(0)
        Cells.LinkLoss = Tables(1).cells(1)(1)
        Cells.SystemORL = Tables(1).cells(1)(2)
        Cells.Attenuation = Tables(1).cells(1)(3)

        Cells.EOF = Tables(2).cells(1)(0)
    End Sub

    ''' <summary>
    ''' Draws the tables in index order on the tab's paint event arguments.
    ''' </summary>
    Sub Paint(sender As Object, e As PaintEventArgs)
        Tables(0).Draw(e)
        Tables(1).Draw(e)
        Tables(2).Draw(e)
    End Sub

    ''' <summary>
    ''' Invalidates the cell's print rectangle as it is before AutoSize runs, so if resizing moves
    ''' the cell, only the old area is queued for repaint; the full Refresh at the end of
    ''' UpdateFromTrace redraws the rest.
    ''' </summary>
    Sub UpdateCell(ByRef cell As My_Table_Cell_Class, t As String)
        cell.text = t
        frmMain.Tab_Thresholds.Invalidate(cell.rect_Print)
        AutoSize()
    End Sub

    ''' <summary>
    ''' Order matters: Tables(2) uses Tables(1)'s bottom from before this call, and Tables(1) is
    ''' placed last so it starts Margin right of table 0's width after MatchWidth, e.g. a right edge
    ''' of 235 puts Tables(1) at 250.
    ''' </summary>
    Sub AutoSize()
        Tables(0).AutoSize(TableLeft, TableTop)
        Tables(2).AutoSize(TableLeft, Tables(1).settings.Bottom + Margin)
        Tables(0).MatchWidth(Tables(2))
        Tables(1).AutoSize(Tables(0).settings.Right + Margin, TableTop)
    End Sub

    ''' <summary>
    ''' The primary trace may be Nothing, which UpdateFromTrace handles by showing empty tables.
    ''' </summary>
    Sub Refresh()
        UpdateFromTrace(frmMain.OTDR.Graph.PrimaryTrace)
    End Sub

    ''' <summary>
    ''' All nine linked cells are cleared first so values from a previous trace never remain; each
    ''' clear also re-runs AutoSize.
    ''' </summary>
    Sub UpdateFromTrace(ByRef t As OTDR_Trace_Class)

        UpdateCell(Cells.SpliceLoss, "")
        UpdateCell(Cells.ConnectorLoss, "")
        UpdateCell(Cells.Reflectance, "")
        UpdateCell(Cells.LinkLength, "")
        UpdateCell(Cells.LinkLoss, "")
        UpdateCell(Cells.SystemORL, "")
        UpdateCell(Cells.Attenuation, "")
        UpdateCell(Cells.EventAttenuation, "")
        UpdateCell(Cells.EOF, "")

        ' With no trace, the cleared tables are repainted and nothing else is filled.
        If t Is Nothing Then frmMain.Tab_Thresholds.Refresh() : Exit Sub

        ' A test standard takes precedence over trend data and trace thresholds; in this branch
        ' reflectance, system ORL, event attenuation and EOF stay blank.
        If t.TestStandard IsNot Nothing Then
            If t.TestStandard.maxSpliceLoss.Enabled Then UpdateCell(Cells.SpliceLoss, t.TestStandard.maxSpliceLoss.Value.ToString("f2") + " dB")
            If t.TestStandard.maxConnectorLoss.Enabled Then UpdateCell(Cells.ConnectorLoss, t.TestStandard.maxConnectorLoss.Value.ToString("f2") + " dB")
            If t.TestStandard.maxLength.Enabled Then UpdateCell(Cells.LinkLength, t.TestStandard.maxLength.Value.ToString("f2") + " Km")

            ' Wavelength is in picometres, so 1310 nm arrives as 1310000 and selects the 1310
            ' fields; a wavelength not listed leaves attenuation and link loss blank.
            If t.WavelengthInPicometers = 850000 Then
                If t.TestStandard.maxAttenuationAt850.Enabled Then UpdateCell(Cells.Attenuation, t.TestStandard.maxAttenuationAt850.Value.ToString("f2") + " dB/Km")
                If t.TestStandard.maxLinkLossAt850.Enabled Then UpdateCell(Cells.LinkLoss, t.TestStandard.maxLinkLossAt850.Value.ToString("f2") + " dB")
            ElseIf t.WavelengthInPicometers = 1300000 Then
                If t.TestStandard.maxAttenuationAt1300.Enabled Then UpdateCell(Cells.Attenuation, t.TestStandard.maxAttenuationAt1300.Value.ToString("f2") + " dB/Km")
                If t.TestStandard.maxLinkLossAt1300.Enabled Then UpdateCell(Cells.LinkLoss, t.TestStandard.maxLinkLossAt1300.Value.ToString("f2") + " dB")
            ElseIf t.WavelengthInPicometers = 1310000 Then
                If t.TestStandard.maxAttenuationAt1310.Enabled Then UpdateCell(Cells.Attenuation, t.TestStandard.maxAttenuationAt1310.Value.ToString("f2") + " dB/Km")
                If t.TestStandard.maxLinkLossAt1310.Enabled Then UpdateCell(Cells.LinkLoss, t.TestStandard.maxLinkLossAt1310.Value.ToString("f2") + " dB")
            ElseIf t.WavelengthInPicometers = 1490000 Then
                If t.TestStandard.maxAttenuationAt1490.Enabled Then UpdateCell(Cells.Attenuation, t.TestStandard.maxAttenuationAt1490.Value.ToString("f2") + " dB/Km")
                If t.TestStandard.maxLinkLossAt1490.Enabled Then UpdateCell(Cells.LinkLoss, t.TestStandard.maxLinkLossAt1490.Value.ToString("f2") + " dB")
            ElseIf t.WavelengthInPicometers = 1550000 Then
                If t.TestStandard.maxAttenuationAt1550.Enabled Then UpdateCell(Cells.Attenuation, t.TestStandard.maxAttenuationAt1550.Value.ToString("f2") + " dB/Km")
                If t.TestStandard.maxLinkLossAt1550.Enabled Then UpdateCell(Cells.LinkLoss, t.TestStandard.maxLinkLossAt1550.Value.ToString("f2") + " dB")
            ElseIf t.WavelengthInPicometers = 1625000 Then
                If t.TestStandard.maxAttenuationAt1625.Enabled Then UpdateCell(Cells.Attenuation, t.TestStandard.maxAttenuationAt1625.Value.ToString("f2") + " dB/Km")
                If t.TestStandard.maxLinkLossAt1625.Enabled Then UpdateCell(Cells.LinkLoss, t.TestStandard.maxLinkLossAt1625.Value.ToString("f2") + " dB")
            End If
        ElseIf t.TrendData.TrendFile Then
            If t.TrendData.SpliceLossEnabled Then UpdateCell(Cells.SpliceLoss, t.TrendData.SpliceLossMax.ToString("f2") + " dB")
            If t.TrendData.ConnectorLossEnabled Then UpdateCell(Cells.ConnectorLoss, t.TrendData.ConnectorLossMax.ToString("f2") + " dB")
            If t.TrendData.SpanAttenuationThresholdEnabled Then UpdateCell(Cells.EventAttenuation, t.TrendData.SpanAttenuationThreshold.ToString("f2") + " dB")

            If t.TrendData.LinkLossEnabled Then UpdateCell(Cells.LinkLoss, t.TrendData.LinkLossMax.ToString("f2") + " dB")
            If t.TrendData.LengthEnabled Then UpdateCell(Cells.LinkLength, t.TrendData.LengthMax.ToString("f2") + " Km")
            If t.TrendData.AttenuationEnabled Then UpdateCell(Cells.Attenuation, t.TrendData.AttenuationMax.ToString("f2") + " dB/Km")
            If t.TrendData.SystemORLEnabled Then UpdateCell(Cells.SystemORL, t.TrendData.SystemORLMax.ToString("f2") + " dB")

            If t.Thresholds.Reflectance.Enabled And t.Thresholds.Reflectance.Valid Then UpdateCell(Cells.Reflectance, t.Thresholds.Reflectance.Value.ToString("f2") + " dBm")
            ' EOF is written without any Enabled or Valid check, so it always shows a value in
            ' this branch.
            UpdateCell(Cells.EOF, t.Thresholds.EOF.Value.ToString("f2") + " dB")
        Else
            If t.Thresholds.SpliceLoss.Enabled And t.Thresholds.SpliceLoss.Valid Then UpdateCell(Cells.SpliceLoss, t.Thresholds.SpliceLoss.Value.ToString("f2") + " dB")
            If t.Thresholds.ConnectorLoss.Enabled And t.Thresholds.ConnectorLoss.Valid Then UpdateCell(Cells.ConnectorLoss, t.Thresholds.ConnectorLoss.Value.ToString("f2") + " dB")
            If t.Thresholds.Reflectance.Enabled And t.Thresholds.Reflectance.Valid Then UpdateCell(Cells.Reflectance, t.Thresholds.Reflectance.Value.ToString("f2") + " dBm")

            ' Link loss and system ORL show "N/A" when unusable, while the event cells above stay
            ' blank; "f2" gives two decimals, e.g. 0.3 becomes "0.30 dB".
            If t.Thresholds.LinkLoss.Enabled And t.Thresholds.LinkLoss.Valid Then UpdateCell(Cells.LinkLoss, t.Thresholds.LinkLoss.Value.ToString("f2") + " dB") Else UpdateCell(Cells.LinkLoss, "N/A")
            If t.Thresholds.SystemORL.Enabled And t.Thresholds.SystemORL.Valid Then UpdateCell(Cells.SystemORL, t.Thresholds.SystemORL.Value.ToString("f2") + " dB") Else UpdateCell(Cells.SystemORL, "N/A")

            UpdateCell(Cells.EOF, t.Thresholds.EOF.Value.ToString("f2") + " dB")
        End If

        ' Refresh repaints the whole tab at once, covering any area the per-cell invalidations
        ' missed after tables moved.
        frmMain.Tab_Thresholds.Refresh()
    End Sub

    ''' <summary>
    ''' Clicks do nothing without a primary trace, and only clicks inside one of the three tables
    ''' count.
    ''' </summary>
    Sub MouseClick(sender As Object, e As MouseEventArgs)
        If frmMain.OTDR.Graph.PrimaryTrace Is Nothing Then Exit Sub
        If (Tables(0).rect.Contains(e.X, e.Y) Or Tables(1).rect.Contains(e.X, e.Y) Or Tables(2).rect.Contains(e.X, e.Y)) Then
            ' ToUpper makes the extension test case-insensitive, so "a.sor" matches; other file
            ' types never open the editor.
            If frmMain.OTDR.Graph.PrimaryTrace.FilePath.ToUpper.EndsWith(".SOR") Then Form_Threshold_Editor.Show()
        End If
    End Sub
End Class
