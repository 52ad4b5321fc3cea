''' <summary>
''' Builds and paints a schematic strip of an OTDR trace on the schematic tab. Each event of the
''' main graph's primary trace becomes a 50 by 50 box, laid out left to right and wrapped into rows,
''' and one summary box for the whole link follows them. Paint rebuilds the boxes only when the
''' tab's client size differs from the stored drawArea size, while Refresh always rebuilds and then
''' repaints the tab. CreateFromTrace picks a SchematicItem subclass for each event, sets its rect
''' and only then calls CreateFromEvent, which copies values from the event and lays out text strips
''' inside that rect. Each item's Draw later renders from those copies, reading only the launch
''' location and the current unit of measure from shared state at paint time.
''' </summary>
Public Class Class_OTDR_Schematic_Tab
    ''' <summary>
    ''' Holds the SchematicItem objects in drawing order; CreateFromTrace replaces its whole
    ''' contents and disposes each old item's font first.
    ''' </summary>
    Public items As New Collection
    ''' <summary>
    ''' Tab client size the current items were built for; the width also sets where CreateFromTrace
    ''' wraps boxes onto a new row.
    ''' </summary>
    Public drawAreaWidth As Integer = 100000
    Public drawAreaHeight As Integer = 100000

    ''' <summary>
    ''' Draws every item in collection order onto the supplied Graphics, so where boxes overlap the
    ''' later item paints over the earlier one.
    ''' </summary>
    Public Sub Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        ' Layout depends on the tab width, so the items are rebuilt only when the tab size
        ' changes and are reused on other paints. Any tab size other than the 100000 starting
        ' values triggers a build on the first paint.
        If drawAreaWidth <> frmMain.Tab_Schematic.ClientSize.Width Or drawAreaHeight <> frmMain.Tab_Schematic.ClientSize.Height Then
            ' The new size is stored before the rebuild because CreateFromTrace reads
            ' drawAreaWidth to decide where rows wrap.
            Me.drawAreaWidth = frmMain.Tab_Schematic.ClientSize.Width
            Me.drawAreaHeight = frmMain.Tab_Schematic.ClientSize.Height
            With frmMain.OTDR.Graph
                CreateFromTrace(.PrimaryTrace)
            End With
        End If

        For Each i As SchematicItem In Me.items
            i.Draw(e.Graphics)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds even when the size is unchanged, for changes to the trace itself, then has the tab
    ''' repaint at once; since the stored size still matches, the Paint that follows draws these
    ''' items without building them again.
    ''' </summary>
    Public Sub Refresh()
        With frmMain.OTDR.Graph
            CreateFromTrace(.PrimaryTrace)
        End With
        frmMain.Tab_Schematic.Refresh()
    End Sub

    ''' <summary>
    ''' Rebuilds items from trace t with the first box's top-left corner at (left, top); every box
    ''' is w by h, 50 by 50 pixels.
    ''' </summary>
    Public Sub CreateFromTrace(ByRef t As OTDR_Trace_Class, Optional left As Integer = 20, Optional top As Integer = 20)
        Dim f As SchematicItem
        Dim x = left
        Dim y = top
        Dim w = 50
        Dim h = 50
        ' Each subclass constructor makes its own Font, so the old fonts are disposed before the
        ' list is cleared; the Nothing check covers items that never create one.
        For Each old As SchematicItem In items
            If old.font IsNot Nothing Then
                old.font.Dispose()
            End If
        Next
        items.Clear()


        ' The return comes after the clear, so a missing trace also removes the boxes of any
        ' earlier trace and Paint then draws nothing.
        If t Is Nothing Then
            Return
        End If

        For Each e As OTDR_Event_Class In t.Events.Collection
            ' Called before any flag is read, so whatever it updates on the event is in place when
            ' CreateFromEvent copies the event's values.
            e.DeterminePassStatus()
            If e.Flags.Receive Then
            End If
            ' The first matching test wins: a span flag beats EOF and reflective, and an event
            ' with none of those flags becomes a splice only when its loss is above zero, so a
            ' loss of 0 or, say, -0.050 dB is drawn as a gain.
            If e.Flags.Span Then
                f = New SchematicItem_Span
            ElseIf e.Flags.EOF Then
                f = New SchematicItem_EndOfFiber
            ElseIf e.Flags.Reflective Then
                f = New SchematicItem_Reflection
            ElseIf e.Loss > 0 Then
                f = New SchematicItem_Splice
            Else
                f = New SchematicItem_Gain
            End If

            ' rect has to be set before CreateFromEvent, because the subclasses compute their text
            ' strips from rect and font there; in the other order the strips would be placed
            ' against an empty rectangle at the origin.
            f.rect = New Rectangle(x, y, w, h)
            f.CreateFromEvent(e)

            Me.items.Add(f)
            x += w
            ' Wraps when the next 50 px box would pass the right edge. With drawAreaWidth 300 and
            ' left 20, boxes start at x 20, 70, 120, 170 and 220; x then becomes 270, and 270 + 50
            ' = 320 exceeds 300, so the next box goes to x 20 on a row 70 px lower, leaving 20 px
            ' between rows.
            If x + 50 > Me.drawAreaWidth Then
                x = left
                y += 70
            End If
            ' Events after the end-of-fiber event are not drawn, but the EOF box itself is added
            ' before the loop ends.
            If e.Flags.EOF Then
                Exit For
            End If
        Next

        ' The summary box starts 10 px after the last position. If the last step wrapped, x is
        ' back at left, so the box lands at left + 10 on the new row; with no events at all it
        ' lands at left + 10, top.
        x += 10
        f = New SchematicItem_Link
        f.rect = New Rectangle(x, y, w, h)
        ' A fresh event built from the trace is passed so that the link item can reach the trace's
        ' link totals through its ParentTrace.
        f.CreateFromEvent(New OTDR_Event_Class(t))
        Me.items.Add(f)

    End Sub

    ''' <summary>
    ''' Base of every schematic box: CreateFromTrace sets rect and then calls CreateFromEvent once,
    ''' and Paint calls Draw on each paint; the base versions do nothing.
    ''' </summary>
    Public Class SchematicItem
        Public rect As Rectangle
        ''' <summary>
        ''' Owned by the item and disposed by CreateFromTrace on the next rebuild, so one font must
        ''' not be shared between items.
        ''' </summary>
        Public font As Font
        ''' <summary>
        ''' Source event, stored by the per-event items; the link and launch items leave it Nothing.
        ''' </summary>
        Public _event As OTDR_Event_Class
        Public Overridable Sub Draw(ByRef g As Graphics)

        End Sub

        Public Overridable Sub CreateFromEvent(ByRef e As OTDR_Event_Class)

        End Sub
    End Class

    ''' <summary>
    ''' Draws a fibre section as a line through the middle of its box, with the length above and the
    ''' loss below, and no fill or border.
    ''' </summary>
    Public Class SchematicItem_Span
        Inherits SchematicItem

        Private SpanLengthInKm As Double
        Private Loss As Double
        Private LengthStringRect As Rectangle
        Private LossStringRect As Rectangle

        Public Sub New()
            font = New Font("Ariel", 7, FontStyle.Regular)
        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim lengthString As String
            Dim lossString As String
            Dim strFmt As New StringFormat

            lossString = Loss.ToString("f3") & " dB"
            ' The length is shown in the current unit with three decimals; unlike the point boxes,
            ' it is not offset by the launch location.
            lengthString = UoM.Convert_FromKilometers_ToCurrent(SpanLengthInKm).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)

            strFmt.Alignment = StringAlignment.Center
            strFmt.LineAlignment = StringAlignment.Center

            g.DrawString(lengthString, font, Brushes.Black, LengthStringRect, strFmt)
            g.DrawString(lossString, font, Brushes.Black, LossStringRect, strFmt)

            ' Midline of the box: with top 20 and height 50 the line runs at y 45.
            g.DrawLine(Pens.Black, Me.rect.Left, CInt(Me.rect.Top + Me.rect.Height / 2), Me.rect.Right, CInt(Me.rect.Top + Me.rect.Height / 2))
        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            Me._event = e
            SpanLengthInKm = e.DistanceInKilometers
            ' The loss shown comes from the event's TwoPoint value, not from its Loss.
            Loss = e.TwoPoint
            ' Both strips are one font height tall and sit either side of the midline with a 1 px
            ' gap. With top 20, height 50 and a font height of 11, the length strip spans y 33 to
            ' 44 and the loss strip 46 to 57, leaving the line at 45 clear.
            LengthStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + Me.rect.Height / 2 - Me.font.Height - 1, Me.rect.Right, Me.rect.Top + Me.rect.Height / 2 - 1)
            LossStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + Me.rect.Height / 2 + 1, Me.rect.Right, Me.rect.Top + Me.rect.Height / 2 + Me.font.Height + 1)
        End Sub
    End Class

    ''' <summary>
    ''' Box for an event with positive loss that is neither span, EOF nor reflective: distance at
    ''' the top, loss at the bottom, green fill on pass and pink on fail, and a glyph chosen by the
    ''' splitter count.
    ''' </summary>
    Public Class SchematicItem_Splice
        Inherits SchematicItem

        Private SpliceLoss As Double
        Private DistanceInKilometers As Double
        Private Pass As Boolean
        Private PONSplitterCount As Integer

        Private DistanceStringRect As Rectangle
        Private LossStringRect As Rectangle

        Public Sub New()
            font = New Font("Ariel", 7, FontStyle.Regular)
        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim distanceString As String
            Dim lossString As String
            Dim strFmt As New StringFormat

            ' Distance is measured from the launch location, read from the primary trace at paint
            ' time. An event at 1.250 km with the launch at 0.250 km shows 1.000 when the current
            ' unit is kilometres.
            distanceString = UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm()).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            lossString = SpliceLoss.ToString("f3") & " dB"

            strFmt.Alignment = StringAlignment.Center
            strFmt.LineAlignment = StringAlignment.Center

            If Me.Pass Then
                g.FillRectangle(Brushes.LightGreen, Me.rect)
            Else
                g.FillRectangle(Brushes.LightPink, Me.rect)
            End If
            g.DrawRectangle(Pens.Black, Me.rect)

            g.DrawString(distanceString, font, Brushes.Black, DistanceStringRect, strFmt)
            ' Only the loss text turns red on failure; the distance text stays black.
            If Me.Pass Then
                g.DrawString(lossString, font, Brushes.Black, LossStringRect, strFmt)
            Else
                g.DrawString(lossString, font, Brushes.Red, LossStringRect, strFmt)
            End If

            ' Glyph points are fractions of the box: for a box at left 20 and width 50, 0.1, 0.5
            ' and 0.9 of the width fall at x 25, 45 and 65. A count of 2 draws a stem into a
            ' vertical bar with outputs at 35% and 65% of the height.
            If PONSplitterCount = 2 Then
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height))
            ElseIf PONSplitterCount = 4 Then
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.45 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.45 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.55 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.55 * Me.rect.Height))
            ElseIf PONSplitterCount > 4 Then
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.35 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.65 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.425 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.425 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.575 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.575 * Me.rect.Height))

                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.55 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))

                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.65 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.7 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))

                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.75 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.8 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))

                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.85 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))
            Else
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height), CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height), CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height))
                g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height))
            End If
        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            Me._event = e
            Me.SpliceLoss = e.Loss
            Me.DistanceInKilometers = e.DistanceInKilometers
            ' With pass checks disabled the box counts as passing, so it is green and its loss
            ' text black.
            If e.Flags.Pass.Enabled Then
                Me.Pass = e.Flags.Pass.Overall
            Else
                Me.Pass = True
            End If
            Me.PONSplitterCount = e.SplitterCount

            ' The distance strip is one font height tall and starts 2 px below the top; the loss
            ' strip ends 2 px above the bottom. Both are fixed here, so moving rect later does not
            ' move the text.
            DistanceStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + 2, Me.rect.Right, Me.rect.Top + Me.font.Height + 2)
            LossStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Bottom - Me.font.Height - 2, Me.rect.Right, Me.rect.Bottom - 2)
        End Sub
    End Class

    ''' <summary>
    ''' Box for a reflective event: the fill follows the overall pass result, the loss text colour
    ''' follows the loss result, and the glyph is a raised pulse.
    ''' </summary>
    Public Class SchematicItem_Reflection
        Inherits SchematicItem

        Private PassReflectance As Boolean
        Private PassLoss As Boolean
        Private PassOverall As Boolean
        Private Loss As Double
        Private Reflectance As Double
        Private DistanceInKilometers As Double

        Private DistanceStringRect As Rectangle
        Private LossStringRect As Rectangle

        Public Sub New()
            font = New Font("Ariel", 7, FontStyle.Regular)
        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim distanceString As String
            Dim lossString As String
            Dim strFmt As New StringFormat

            strFmt.Alignment = StringAlignment.Center
            strFmt.LineAlignment = StringAlignment.Center
            distanceString = UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm()).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            lossString = Loss.ToString("f3") & " dB"

            If Me.PassOverall Then
                g.FillRectangle(Brushes.LightGreen, Me.rect)
            Else
                g.FillRectangle(Brushes.LightPink, Me.rect)
            End If
            g.DrawRectangle(Pens.Black, Me.rect)

            g.DrawString(distanceString, font, Brushes.Black, DistanceStringRect, strFmt)
            If Me.PassLoss Then
                g.DrawString(lossString, font, Brushes.Black, LossStringRect, strFmt)
            Else
                g.DrawString(lossString, font, Brushes.Red, LossStringRect, strFmt)
            End If

            ' Pulse: a baseline at 60% of the height rises to 40% between 40% and 60% of the
            ' width, then drops back down.
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height), CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height), CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height), CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height), CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height))
        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            Me._event = e
            Me.Loss = e.Loss
            Me.Reflectance = e.Reflectance
            Me.DistanceInKilometers = e.DistanceInKilometers
            ' Without pass checks, all three results are set to pass.
            If e.Flags.Pass.Enabled Then
                Me.PassOverall = e.Flags.Pass.Overall
                Me.PassReflectance = e.Flags.Pass.Reflectance
                Me.PassLoss = e.Flags.Pass.Loss
            Else
                Me.PassOverall = True
                Me.PassReflectance = True
                Me.PassLoss = True
            End If

            DistanceStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + 2, Me.rect.Right, Me.rect.Top + Me.font.Height + 2)
            LossStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Bottom - Me.font.Height - 2, Me.rect.Right, Me.rect.Bottom - 2)
        End Sub
    End Class

    ''' <summary>
    ''' Box for an event with zero or negative loss that is neither span, EOF nor reflective, so its
    ''' loss reads 0 or below, such as -0.050 dB. Except for its rising glyph it is laid out like
    ''' the splice box.
    ''' </summary>
    Public Class SchematicItem_Gain
        Inherits SchematicItem

        Private SpliceLoss As Double
        Private DistanceInKilometers As Double
        Private Pass As Boolean

        Private DistanceStringRect As Rectangle
        Private LossStringRect As Rectangle

        Public Sub New()
            font = New Font("Ariel", 7, FontStyle.Regular)
        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim distanceString As String
            Dim lossString As String
            Dim strFmt As New StringFormat

            distanceString = UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm()).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            lossString = SpliceLoss.ToString("f3") & " dB"

            strFmt.Alignment = StringAlignment.Center
            strFmt.LineAlignment = StringAlignment.Center

            If Me.Pass Then
                g.FillRectangle(Brushes.LightGreen, Me.rect)
            Else
                g.FillRectangle(Brushes.LightPink, Me.rect)
            End If
            g.DrawRectangle(Pens.Black, Me.rect)

            g.DrawString(distanceString, font, Brushes.Black, DistanceStringRect, strFmt)
            If Me.Pass Then
                g.DrawString(lossString, font, Brushes.Black, LossStringRect, strFmt)
            Else
                g.DrawString(lossString, font, Brushes.Red, LossStringRect, strFmt)
            End If

            ' The glyph climbs diagonally from 60% to 40% of the height between 40% and 60% of the
            ' width.
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height), CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.4 * Me.rect.Width), CInt(Me.rect.Top + 0.6 * Me.rect.Height), CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.6 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height), CInt(Me.rect.Left + 0.9 * Me.rect.Width), CInt(Me.rect.Top + 0.4 * Me.rect.Height))
        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            Me._event = e
            Me.SpliceLoss = e.Loss
            Me.DistanceInKilometers = e.DistanceInKilometers
            If e.Flags.Pass.Enabled Then
                Me.Pass = e.Flags.Pass.Overall
            Else
                Me.Pass = True
            End If

            DistanceStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + 2, Me.rect.Right, Me.rect.Top + Me.font.Height + 2)
            LossStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Bottom - Me.font.Height - 2, Me.rect.Right, Me.rect.Bottom - 2)
        End Sub
    End Class

    ''' <summary>
    ''' Creates no font, leaving font Nothing, which is the case the disposal loop in
    ''' CreateFromTrace checks for.
    ''' </summary>
    Public Class SchematicItem_Launch
        Inherits SchematicItem

        Public Sub New()

        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)

        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)

        End Sub
    End Class

    ''' <summary>
    ''' End box: a distance strip at the top only, no loss text, and a line ending in a vertical bar
    ''' at half the width.
    ''' </summary>
    Public Class SchematicItem_EndOfFiber
        Inherits SchematicItem

        Private DistanceInKilometers As Double
        Private Pass As Boolean
        Private DistanceStringRect As Rectangle

        Public Sub New()
            font = New Font("Ariel", 7, FontStyle.Regular)
        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim distanceString As String
            Dim strFmt As New StringFormat

            distanceString = UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm()).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)

            strFmt.Alignment = StringAlignment.Center
            strFmt.LineAlignment = StringAlignment.Center

            If Me.Pass Then
                g.FillRectangle(Brushes.LightGreen, Me.rect)
            Else
                g.FillRectangle(Brushes.LightPink, Me.rect)
            End If
            g.DrawRectangle(Pens.Black, Me.rect)

            g.DrawString(distanceString, font, Brushes.Black, DistanceStringRect, strFmt)

            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.1 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))
            ' The bar spans 30% to 70% of the height, taller than the line it ends.
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.3 * Me.rect.Height), CInt(Me.rect.Left + 0.5 * Me.rect.Width), CInt(Me.rect.Top + 0.7 * Me.rect.Height))
        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            Me._event = e
            Me.DistanceInKilometers = e.DistanceInKilometers
            ' Pass is set to true whatever the event's flags say, so this box is always filled
            ' green.
            Me.Pass = True

            DistanceStringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + 2, Me.rect.Right, Me.rect.Top + Me.font.Height + 2)
        End Sub
    End Class

    ''' <summary>
    ''' Summary box for the whole link, always added last: ORL at the top and total loss at the
    ''' bottom, each red when its own check fails, and a line between two end bars.
    ''' </summary>
    Public Class SchematicItem_Link
        Inherits SchematicItem

        Private loss As Double
        Private ORL As Double
        Private pass As Boolean
        Private ORLPass As Boolean
        Private lossPass As Boolean
        Private stringRect As Rectangle

        Public Sub New()
            font = New Font("Ariel", 7, FontStyle.Regular)
        End Sub

        Public Overrides Sub Draw(ByRef g As Graphics)
            ' Two decimals here, against three on the per-event boxes.
            Dim lnkLossString As String = Me.loss.ToString("f2") & " dB"
            Dim lnkORLString As String = Me.ORL.ToString("f2") & " dB ORL"
            Dim strFmt As New StringFormat
            Dim br As Brush

            strFmt.Alignment = StringAlignment.Center
            strFmt.LineAlignment = StringAlignment.Center

            ' The fill is green only when both the loss check and the ORL check pass, as combined
            ' in CreateFromEvent.
            If Me.pass Then
                g.FillRectangle(Brushes.LightGreen, Me.rect)
            Else
                g.FillRectangle(Brushes.LightPink, Me.rect)
            End If
            g.DrawRectangle(Pens.Black, Me.rect)

            br = Brushes.Black
            If Not ORLPass Then
                br = Brushes.Red
            End If
            ' The text strips are recomputed here on every paint from rect and font, rather than
            ' once in CreateFromEvent.
            stringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Top + 2, Me.rect.Right, Me.rect.Top + 2 + Me.font.Height)
            g.DrawString(lnkORLString, font, br, stringRect, strFmt)

            br = Brushes.Black
            If Not lossPass Then
                br = Brushes.Red
            End If
            stringRect = Rectangle.FromLTRB(Me.rect.Left, Me.rect.Bottom - 2 - Me.font.Height, Me.rect.Right, Me.rect.Bottom - 2)
            g.DrawString(lnkLossString, font, br, stringRect, strFmt)

            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.2 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height), CInt(Me.rect.Left + 0.8 * Me.rect.Width), CInt(Me.rect.Top + 0.5 * Me.rect.Height))
            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.8 * Me.rect.Width), CInt(Me.rect.Top + 0.3 * Me.rect.Height), CInt(Me.rect.Left + 0.8 * Me.rect.Width), CInt(Me.rect.Top + 0.7 * Me.rect.Height))

            g.DrawLine(Pens.Black, CInt(Me.rect.Left + 0.2 * Me.rect.Width), CInt(Me.rect.Top + 0.3 * Me.rect.Height), CInt(Me.rect.Left + 0.2 * Me.rect.Width), CInt(Me.rect.Top + 0.7 * Me.rect.Height))
        End Sub

        ''' <summary>
        ''' Reads the totals from the trace through the event's ParentTrace. For example, lossPass
        ''' True and ORLPass False give pass False: a pink box with red ORL text and black loss
        ''' text.
        ''' </summary>
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            Me.loss = e.ParentTrace.Link.Loss
            Me.ORL = e.ParentTrace.Link.ORL
            Me.ORLPass = e.ParentTrace.Link.ORLPass
            Me.lossPass = e.ParentTrace.Link.LossPass
            Me.pass = (Me.lossPass And Me.ORLPass)
        End Sub
    End Class
End Class
