' Keeps the main form's layout proportional to its current size and lets the user drag the OTDR
' measurement cursors from the map graph. ResizeApplication recomputes the sizes and positions of
' the table, the stats grid and the TLS tab controls, then repaints whichever OTDR views exist;
' form resizes and splitter moves all call it. A left click on the map moves the active cursor to
' the nearest trace point and starts a timer. The timer repeats that move from the live mouse
' position until mouse-up stops it.
Imports ZedGraph

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

#Region "General"

    Public Sub ResizeApplication()
        SplitContainer1.Width = Me.Width - 10
        SplitContainer1.Height = Me.Height - 85

        MainMenu.Width = Me.Width - 15
        MainToolStrip.Width = Me.Width - 15

        ' The sizing below needs Table to have at least 18 columns and 10 rows, and Stats at least
        ' 2 columns and 8 rows.
        If Table.Columns.Count > 0 Then        'In case columns aren't defined.                
            ' ClientSize, because under Mono a panel's Width and Height read 0 while it is hidden,
            ' as the OSA page is once frmMain_Load removes it.
            Dim TableWidth = SplitContainer6.Panel2.ClientSize.Width
            ' Ten equal rows share the panel height minus 4 pixels; a client height of 304 gives
            ' rows of 30.
            Dim TableRowHeight = (SplitContainer6.Panel2.ClientSize.Height - 4) / 10
            ' The 18 columns form nine primary/secondary pairs splitting the width 35/65. A
            ' 900-pixel width gives 35 and 65, so each pair is 100 and the nine pairs fill 900.
            ' Fractions are rounded when assigned to the integer Width.
            Dim PrimaryColumnWidth = (TableWidth * 0.35) / 9
            Dim SecondaryColumnWidth = (TableWidth * 0.65) / 9
            Table.Columns(0).Width = PrimaryColumnWidth
            Table.Columns(1).Width = SecondaryColumnWidth
            Table.Columns(2).Width = PrimaryColumnWidth
            Table.Columns(3).Width = SecondaryColumnWidth
            Table.Columns(4).Width = PrimaryColumnWidth
            Table.Columns(5).Width = SecondaryColumnWidth
            Table.Columns(6).Width = PrimaryColumnWidth
            Table.Columns(7).Width = SecondaryColumnWidth
            Table.Columns(8).Width = PrimaryColumnWidth
            Table.Columns(9).Width = SecondaryColumnWidth
            Table.Columns(10).Width = PrimaryColumnWidth
            Table.Columns(11).Width = SecondaryColumnWidth
            Table.Columns(12).Width = PrimaryColumnWidth
            Table.Columns(13).Width = SecondaryColumnWidth
            Table.Columns(14).Width = PrimaryColumnWidth
            Table.Columns(15).Width = SecondaryColumnWidth
            Table.Columns(16).Width = PrimaryColumnWidth
            Table.Columns(17).Width = SecondaryColumnWidth
            Table.Rows(0).Height = TableRowHeight
            Table.Rows(1).Height = TableRowHeight
            Table.Rows(2).Height = TableRowHeight
            Table.Rows(3).Height = TableRowHeight
            Table.Rows(4).Height = TableRowHeight
            Table.Rows(5).Height = TableRowHeight
            Table.Rows(6).Height = TableRowHeight
            Table.Rows(7).Height = TableRowHeight
            Table.Rows(8).Height = TableRowHeight
            Table.Rows(9).Height = TableRowHeight

            ' Stats is split into two equal columns and eight equal rows of its own panel.
            Dim StatsWidth = SplitContainer6.Panel1.ClientSize.Width / 2
            Dim StatsRowHeight = SplitContainer6.Panel1.ClientSize.Height / 8
            Stats.Columns(0).Width = StatsWidth
            Stats.Columns(1).Width = StatsWidth
            Stats.Rows(0).Height = StatsRowHeight
            Stats.Rows(1).Height = StatsRowHeight
            Stats.Rows(2).Height = StatsRowHeight
            Stats.Rows(3).Height = StatsRowHeight
            Stats.Rows(4).Height = StatsRowHeight
            Stats.Rows(5).Height = StatsRowHeight
            Stats.Rows(6).Height = StatsRowHeight
            Stats.Rows(7).Height = StatsRowHeight
        End If

        ' This reads Stats' bounds after the resizing above and pins the expand button 1 pixel
        ' inside its top-right corner.
        StatsExpandButton.Location = New Drawing.Point(Stats.Right - StatsExpandButton.Width - 1, Stats.Top + 1)
        ' The collapse button keeps its height on the form and stays 10 pixels in from the form's
        ' right edge.
        StatsCollapseButton.Location = New Drawing.Point(Me.Width - StatsCollapseButton.Width - 10, StatsCollapseButton.Location.Y)

        'TLS tab
        Dim tabWidth = Tab_Control.Width
        ' The margin is 2% of the tab width. The content width is panel 1 of SplitContainer10
        ' minus that margin on both sides.
        Dim tabMargin = tabWidth * 0.02
        Dim contentwidth = SplitContainer10.Panel1.Width - (tabMargin * 2)
        Dim halfwidth = tabWidth * 0.33
        Dim thirdwidth = tabWidth * 0.33

        ' Only the left edge moves; each control keeps its designer Y position.
        TLS_SelectCommand_Label.Location = New Drawing.Point(tabMargin, TLS_SelectCommand_Label.Location.Y)
        TLS_Parameter1_Label.Location = New Drawing.Point(tabMargin, TLS_Parameter1_Label.Location.Y)
        TLS_Parameter2_Label.Location = New Drawing.Point(tabMargin, TLS_Parameter2_Label.Location.Y)
        TLS_Parameter3_Label.Location = New Drawing.Point(tabMargin, TLS_Parameter3_Label.Location.Y)
        TLS_Parameter4_Label.Location = New Drawing.Point(tabMargin, TLS_Parameter4_Label.Location.Y)
        TLS_History_Label.Location = New Drawing.Point(tabMargin, TLS_History_Label.Location.Y)

        TLS_Command_ComboBox.Location = New Drawing.Point(tabMargin, TLS_Command_ComboBox.Location.Y)
        TLS_Command_ComboBox.Width = contentwidth

        TLS_Parameter1_TextBox.Location = New Drawing.Point(tabMargin, TLS_Parameter1_TextBox.Location.Y)
        TLS_Parameter1_TextBox.Width = contentwidth
        TLS_Parameter2_TextBox.Location = New Drawing.Point(tabMargin, TLS_Parameter2_TextBox.Location.Y)
        TLS_Parameter2_TextBox.Width = contentwidth
        TLS_Parameter3_TextBox.Location = New Drawing.Point(tabMargin, TLS_Parameter3_TextBox.Location.Y)
        TLS_Parameter3_TextBox.Width = contentwidth
        TLS_Parameter4_TextBox.Location = New Drawing.Point(tabMargin, TLS_Parameter4_TextBox.Location.Y)
        TLS_Parameter4_TextBox.Width = contentwidth

        TLS_AddToScript_Button.Location = New Drawing.Point(tabMargin, TLS_AddToScript_Button.Location.Y)
        TLS_AddToScript_Button.Width = contentwidth

        ' Three buttons at 32% plus two gaps at 2% fill the content width exactly. With 500 pixels
        ' this gives 160 + 10 + 160 + 10 + 160.
        Dim buttonWidth = contentwidth * 0.32
        Dim widthBetweenButtons = contentwidth * 0.02
        TLS_AddToSub1_Button.Location = New Drawing.Point(tabMargin, TLS_AddToSub1_Button.Location.Y)
        TLS_AddToSub1_Button.Width = buttonWidth
        ' Each button is placed from the previous button's Right. Its width must therefore be set
        ' first, or the gap would use the old width.
        TLS_AddToSub2_Button.Location = New Drawing.Point(TLS_AddToSub1_Button.Right + widthBetweenButtons, TLS_AddToSub1_Button.Location.Y)
        TLS_AddToSub2_Button.Width = buttonWidth
        TLS_AddToSub3_Button.Location = New Drawing.Point(TLS_AddToSub2_Button.Right + widthBetweenButtons, TLS_AddToSub1_Button.Location.Y)
        TLS_AddToSub3_Button.Width = buttonWidth

        TLS_CommandHistory_ListBox.Location = New Drawing.Point(tabMargin, TLS_CommandHistory_ListBox.Location.Y)
        TLS_CommandHistory_ListBox.Width = contentwidth

        ' OTDR and its views can be Nothing, so each repaint is guarded.
        If OTDR Is Nothing = False Then
            If OTDR.Graph Is Nothing = False Then OTDR.Graph.Refresh()
            If OTDR.Map Is Nothing = False Then OTDR.Map.Refresh()
            If OTDR.SchematicTab Is Nothing = False Then OTDR.SchematicTab.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Moving either splitter changes the panels that ResizeApplication measures, so the layout is
    ''' redone.
    ''' </summary>
    Public Sub Splitter6Moving(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer5.SplitterMoved, SplitContainer6.SplitterMoved
        ResizeApplication()
    End Sub

    ''' <summary>
    ''' Handling both Resize and ResizeEnd relays out the form while it is dragged and once more
    ''' when the drag ends.
    ''' </summary>
    Public Sub FormResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize, MyBase.ResizeEnd
        ResizeApplication()
    End Sub

#End Region

#Region "OTDR Map"

    Public Function OTDR_Map_MouseDownEvent(ByVal zgControl As ZedGraphControl, ByVal e As MouseEventArgs) As Boolean Handles OTDR_Map.MouseDownEvent

        ' With no traces loaded there is no curve to snap to. The function then returns False,
        ' leaving the click to ZedGraph.
        If OTDR.Graph.LoadedTraces.Count = 0 Then Exit Function

        ' The curve is taken from the main graph pane, looked up by the primary trace's file path.
        Dim MapCurve = OTDR.Graph.GraphControl.GraphPane.CurveList(OTDR.Graph.PrimaryTrace.FilePath)
        ' Only the left button is handled; other buttons fall through and return False.
        Select Case e.Button
            Case MouseButtons.Left
                Dim DragPoint As New PointF(e.X, e.Y)
                Dim C1 = CSng(MapCurve(CInt(OTDR.Graph.Cursors(0).Index)).X)
                Dim C2 = CSng(MapCurve(CInt(OTDR.Graph.Cursors(1).Index)).X)
                Dim CursorKmValue As Single
                ' ReverseTransform turns the click pixel into an X-axis distance; the Y value is
                ' discarded.
                OTDR_Map.GraphPane.ReverseTransform(DragPoint, CursorKmValue, Nothing)
                ' Only one cursor moves: cursor 0 if it is active, otherwise cursor 1. SnapIndex
                ' converts the distance into a point index.
                If OTDR.Graph.Cursors(0).Active = True Then
                    OTDR.Graph.Cursors(0).Index = SnapIndex(CursorKmValue)
                Else
                    OTDR.Graph.Cursors(1).Index = SnapIndex(CursorKmValue)
                End If

                OTDR.Graph.Refresh()
                ' The timer keeps the cursor following the mouse while the button is held.
                ScrollTimer_MapCursorDrag.Enabled = True
                ' True keeps ZedGraph's own zoom drag off the map, as the main graph's handler does.
                Return True
        End Select

    End Function

    Public Function OTDR_Map_MouseUpEvent(ByVal zgControl As ZedGraphControl, ByVal e As MouseEventArgs) As Boolean Handles OTDR_Map.MouseUpEvent

        ' Stopping the timer ends cursor tracking; the function returns False, so ZedGraph still
        ' sees the mouse-up.
        ScrollTimer_MapCursorDrag.Enabled = False

    End Function

    Public Sub MouseWheelEvent_Map(sender As Object, e As MouseEventArgs) Handles OTDR_Map.MouseWheel
        ' The wheel delta goes to the shared zoom routine.
        MouseWheelZoom(e.Delta)
    End Sub

    Public Sub ScrollTimer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScrollTimer_MapCursorDrag.Tick
        Dim pane As GraphPane = OTDR.Map.GraphControl.GraphPane
        Dim CursorKmValue As Single
        ' Cursor.Position is in screen coordinates, so it is turned into map-control coordinates
        ' before the reverse transform.
        pane.ReverseTransform(CType(OTDR.Map.GraphControl.PointToClient(Cursor.Position), PointF),
                              CursorKmValue, Nothing)
        If OTDR.Graph.Cursors(0).Active = True Then
            OTDR.Graph.Cursors(0).Index = SnapIndex(CursorKmValue)
        Else
            OTDR.Graph.Cursors(1).Index = SnapIndex(CursorKmValue)
        End If
        ' Both views are refreshed so the graph and the map show the cursor in its new place.
        OTDR.Graph.Refresh()
        OTDR.Map.Refresh()
    End Sub

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer's component container is disposed only on an explicit Dispose, not from
        ' finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
