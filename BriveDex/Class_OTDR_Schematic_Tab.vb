''' <summary>
''' Builds and paints a schematic of an OTDR trace on the main form's schematic tab. Each trace
''' event gets one fixed-size box, laid out left to right and wrapped into rows, and one summary box
''' for the whole link follows. CreateFromTrace turns the primary trace's events into SchematicItem
''' subclasses, and each one copies what it needs from its event and works out its text rectangles
''' from its rect. Paint rebuilds that list whenever the tab's client size differs from the stored
''' size, then asks every item to draw itself in insertion order. Refresh rebuilds without checking
''' the size and forces a repaint, and the width stored by Paint decides where rows wrap.
''' </summary>
Public Class Class_OTDR_Schematic_Tab
    ''' <summary>
    ''' Holds the SchematicItem objects in layout and drawing order; each one owns its font, which
    ''' CreateFromTrace disposes before clearing the collection.
    ''' </summary>
    Public items As New Collection
    ''' <summary>
    ''' Last client width seen by Paint, which is also the wrap limit for the layout; the large
    ''' start value makes the first paint differ from any real size.
    ''' </summary>
    Public drawAreaWidth As Integer = 100000
    Public drawAreaHeight As Integer = 100000
    Public Sub Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)    'Paint the whole tab.  First, detect a size change.  If so, then recalc the layout.
        ' The stored size starts at 100000 so the first paint almost always counts as a size
        ' change and builds the layout. The size comes from the tab's client area, so a repaint of
        ' only part of the tab does not rebuild the layout.
        If Not (drawAreaWidth = frmMain.Tab_Schematic.ClientSize.Width) Or (Not drawAreaHeight = frmMain.Tab_Schematic.ClientSize.Height) Then
            drawAreaWidth = frmMain.Tab_Schematic.ClientSize.Width
            drawAreaHeight = frmMain.Tab_Schematic.ClientSize.Height
            ' Rebuilds from the primary trace with a 20 pixel margin at top and left, the same
            ' margins Refresh uses.
            CreateFromTrace(frmMain.OTDR.Graph.PrimaryTrace, 20, 20)
        End If
        ' Items draw in the order CreateFromTrace added them, so a later box would cover an
        ' earlier one if they overlapped.
        For Each item As SchematicItem In items
            item.Draw(e.Graphics)
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the layout with the width Paint last stored, then makes the tab repaint at once;
    ''' Paint then draws the new items and only rebuilds again if the size has changed in the
    ''' meantime.
    ''' </summary>
    Public Sub Refresh() 'There is no automatic Refresh command as used in winform, so do it manually.
        CreateFromTrace(frmMain.OTDR.Graph.PrimaryTrace, 20, 20)
        frmMain.Tab_Schematic.Refresh()
    End Sub
    ''' <summary>
    ''' Discards the current items and creates a box for each event of t, up to and including the
    ''' first end-of-fiber event, then adds a link summary box. Boxes are 50 by 50 pixels placed
    ''' side by side; when the next box would pass drawAreaWidth, the row wraps back to left and
    ''' moves down 70 pixels, leaving a 20 pixel gap between rows. The box position must be set
    ''' before CreateFromEvent, because each item sizes its text areas from rect at that moment.
    ''' </summary>
    Public Sub CreateFromTrace(ByRef t As OTDR_Trace_Class, Optional left As Integer = 20, Optional top As Integer = 20) 'Create a self drawing set of blocks and connectors representing the OTDR trace.
        Dim item As SchematicItem = Nothing
        Dim launch As Boolean = False
        ' These are typed Object, so the additions below are resolved at run time; starting from
        ' Integer values they stay whole numbers.
        Dim x As Object = left
        Dim y As Object = top
        Dim blockWidth As Object = 50
        Dim blockHeight As Object = 50
        ' Each item created its own font in its constructor, so the fonts are released here before
        ' the items are dropped.
        For Each oldItem As SchematicItem In items
            If oldItem.font IsNot Nothing Then oldItem.font.Dispose()
        Next
        items.Clear()
        ' With no trace the collection stays empty and Paint draws nothing.
        If t Is Nothing Then Exit Sub
        For Each e As OTDR_Event_Class In t.Events.Collection                           'Generate a block for each logical event.
            ' Runs before the item is built, so the pass flags read in CreateFromEvent reflect
            ' this call.
            e.DeterminePassStatus()
            If e.Flags.Receive = True Then
                launch = True
            End If
            ' The checks run in priority order: span, end of fiber, reflective, then positive
            ' loss. An event that matches none of them and has zero or negative loss becomes a
            ' gain box, for example a non-reflective event with Loss 0 or -0.05.
            If e.Flags.Span = True Then                                 'New 2.4 - Add Spans
                item = New SchematicItem_Span
            ElseIf e.Flags.EOF = True Then                              'If end of line.
                item = New SchematicItem_EndOfFiber
            ElseIf e.Flags.Reflective = True Then                       'If Reflective
                item = New SchematicItem_Reflection
            ElseIf e.Loss > 0 Then                                      'if Splice
                item = New SchematicItem_Splice
            Else
                item = New SchematicItem_Gain
            End If
            ' Rectangle needs Integers, so the Object values are converted here.
            item.rect = New Rectangle(x, y, blockWidth, blockHeight)
            item.CreateFromEvent(e)
            items.Add(Item:=item, Key:=Nothing, Before:=Nothing, After:=Nothing)
            x = x + blockWidth
            ' Wraps when the next 50 pixel box would not fit. For example, with a width of 200 and
            ' left 20, boxes go at x 20, 70 and 120; after the third, x is 170 and 170 + 50
            ' exceeds 200, so the fourth box starts at x 20, y 90.
            If (x + 50) > drawAreaWidth Then
                x = left
                y = y + 70
            End If

            ' Events after the first end-of-fiber event are not drawn.
            If e.Flags.EOF Then
                Exit For
            End If
        Next e
        ' The link box sits 10 pixels to the right of the last position on the current row,
        ' without the wrap test applied to event boxes.
        x = x + 10  'Create a dummy block to represent the link, and add it to the collection.
        item = New SchematicItem_Link
        item.rect = New Rectangle(x, y, blockWidth, blockHeight)
        ' A new event built from the trace is passed only so the link item can reach the trace's
        ' link totals through ParentTrace.
        item.CreateFromEvent(New OTDR_Event_Class(t))
        items.Add(Item:=item, Key:=Nothing, Before:=Nothing, After:=Nothing)
    End Sub
    ''' <summary>
    ''' Base for the schematic boxes: rect is the box in tab client coordinates, font is created by
    ''' each drawing subclass, and _event keeps the source event. Draw and CreateFromEvent do
    ''' nothing here, so a bare SchematicItem takes a place in the layout but draws nothing.
    ''' </summary>
    Public Class SchematicItem                                        'Abstract Class for the 5 types of steps in Schematic.  Base class has no drawing instructions.
        Public rect As Rectangle
        Public font As Font
        Public [_event] As OTDR_Event_Class
        Public Sub New()
        End Sub
        Public Overridable Sub Draw(ByRef g As Graphics)
        End Sub
        Public Overridable Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
        End Sub
    End Class
    ''' <summary>
    ''' Draws a fiber span as a horizontal line through the middle of its box, with the span length
    ''' above the line and its two-point loss below.
    ''' </summary>
    Public Class SchematicItem_Span                                   'New 2.7 - Created from Dev America Summit 2019
        Inherits SchematicItem 'publically derives from Item and gets to override 2 methods.
        Dim SpanLengthInKm As Double                                  'Length in Km of the span.  Real fiber may interfere here.
        Dim Loss As Double                                            'Splice Loss as reported by device in selected DistanceMode
        Dim LengthStringRect As Rectangle
        Dim LossStringRect As Rectangle
        Public Sub New()
            font = New Font(familyName:="Ariel", emSize:=7, style:=FontStyle.Regular)
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
            'Draw one type of splice for the schematic, a logical element(pass or fail)
            Dim sf As New StringFormat
            Dim lossString As String
            Dim fiberString As String
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            lossString = Loss.ToString("f3") & " dB"
            ' Length is converted from kilometres to the current unit on each draw, so a unit
            ' change shows at the next repaint without a rebuild; unlike the boxed events, no
            ' launch offset is subtracted here.
            fiberString = (UoM.Convert_FromKilometers_ToCurrent(SpanLengthInKm).ToString("f3")) & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            g.DrawString(fiberString, font, Brushes.Black, LengthStringRect, sf)
            g.DrawString(lossString, font, Brushes.Black, LossStringRect, sf)

            ' The midline y is rounded by CInt; for a box at top 20 with height 50 it is 45.
            g.DrawLine(pen:=Pens.Black, x1:=rect.Left, y1:=CInt(rect.Top + rect.Height / 2), x2:=rect.Right, y2:=CInt(rect.Top + rect.Height / 2))
        End Sub
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            _event = e
            SpanLengthInKm = e.DistanceInKilometers
            Loss = e.TwoPoint
            ' Text areas hug the midline, with the length just above it and the loss just below
            ' it, each one font height tall with a 1 pixel gap. With top 20, height 50 and a font
            ' height of 11, the length area spans y 33 to 44 and the loss area y 46 to 57.
            LengthStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + rect.Height / 2 - font.Height - 1, right:=rect.Right, bottom:=rect.Top + rect.Height / 2 - 1)
            LossStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + rect.Height / 2 + 1, right:=rect.Right, bottom:=rect.Top + rect.Height / 2 + font.Height + 1)
        End Sub
    End Class
    ''' <summary>
    ''' Draws a loss event as a green or pink box with the distance at the top, the loss at the
    ''' bottom, and either a splitter icon or a step-down line between them.
    ''' </summary>
    Public Class SchematicItem_Splice                                 'New 2.4 (steal from DG Code)
        Inherits SchematicItem 'publically derives from Item and gets to override 2 methods.
        Dim SpliceLoss As Double
        Dim DistanceInKilometers As Double
        Dim Pass As Boolean
        Dim PONSplitterCount As Integer
        Dim DistanceStringRect As Rectangle
        Dim LossStringRect As Rectangle
        Public Sub New()
            font = New Font(familyName:="Ariel", emSize:=7, style:=FontStyle.Regular)
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
            'Draw one type of splice for the schematic, a logical element(pass or fail)
            Dim Sf As New StringFormat
            Dim DistanceString As String
            Dim lossString As String
            ' Distance is measured from the launch location rather than from the trace start and
            ' is converted to the current unit at draw time. For example, an event at 1.5 km with
            ' the launch at 0.5 km shows 1.000 when the unit is kilometres.
            DistanceString = (UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm)).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            lossString = SpliceLoss.ToString("f3") & " dB"
            Sf.Alignment = StringAlignment.Center
            Sf.LineAlignment = StringAlignment.Center

            ' Fill colour follows Pass, and a failing loss value is also written in red.
            If Pass = True Then
                g.FillRectangle(Brushes.LightGreen, rect)
            Else
                g.FillRectangle(Brushes.LightPink, rect)
            End If
            g.DrawRectangle(Pens.Black, rect)
            g.DrawString(DistanceString, font, Brushes.Black, DistanceStringRect, Sf)
            If Pass = True Then
                g.DrawString(lossString, font, Brushes.Black, LossStringRect, Sf)
            Else
                g.DrawString(lossString, font, Brushes.Red, LossStringRect, Sf)
            End If

            ' Splitter icons: a count of 2 draws one input line forking into outputs at 35% and
            ' 65% of the height, and 4 adds outputs at 45% and 55%. More than 4 uses 42.5% and
            ' 57.5% plus a dashed midline to suggest further outputs. Any other count, including
            ' 3, draws the plain splice line.
            If PONSplitterCount = 2 Then
                ' Coordinates are fractions of the box rounded by CInt, which rounds halves to
                ' even. For a box at 20,20 sized 50, 0.35 of the height gives 37.5, drawn at 38,
                ' and 0.65 gives 52.5, drawn at 52.
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.35 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.65 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.35 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.35 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.65 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.65 * rect.Height))
            ElseIf PONSplitterCount = 4 Then
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.35 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.65 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.35 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.35 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.65 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.65 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.45 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.45 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.55 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.55 * rect.Height))
            ElseIf PONSplitterCount > 4 Then
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.35 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.65 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.35 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.35 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.65 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.65 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.425 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.425 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.575 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.575 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.55 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.6 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.65 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.7 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.75 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.8 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.85 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
            Else
                ' Plain splice: a line from the left that steps down from 40% to 60% of the height
                ' across the middle of the box.
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.4 * rect.Height), x2:=CInt(rect.Left + 0.4 * rect.Width), y2:=CInt(rect.Top + 0.4 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.4 * rect.Width), y1:=CInt(rect.Top + 0.4 * rect.Height), x2:=CInt(rect.Left + 0.6 * rect.Width), y2:=CInt(rect.Top + 0.6 * rect.Height))
                g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.6 * rect.Width), y1:=CInt(rect.Top + 0.6 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.6 * rect.Height))
            End If
        End Sub
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            _event = e
            SpliceLoss = e.Loss
            DistanceInKilometers = e.DistanceInKilometers
            ' When pass/fail checking is off the box counts as passing, so it is drawn green with
            ' black text.
            If e.Flags.Pass.Enabled = True Then
                Pass = e.Flags.Pass.Overall
            Else
                Pass = True   'Results are either disabled or pass.
            End If
            PONSplitterCount = e.SplitterCount
            ' The distance area is one font height tall, starting 2 pixels below the top edge; the
            ' loss area is one font height tall, ending 2 pixels above the bottom edge.
            DistanceStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + 2, right:=rect.Right, bottom:=rect.Top + font.Height + 2)
            LossStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Bottom - font.Height - 2, right:=rect.Right, bottom:=rect.Bottom - 2)
        End Sub
    End Class
    ''' <summary>
    ''' Draws a reflective event like a splice box but with a raised pulse icon; the fill follows
    ''' the overall result, while only the loss result colours the loss text.
    ''' </summary>
    Public Class SchematicItem_Reflection                             'New 2.4 (steal from DG Code)
        Inherits SchematicItem 'publically derives from Item and gets to override 2 methods.
        Dim PassReflectance As Boolean
        Dim PassLoss As Boolean
        Dim PassOverall As Boolean
        Dim Loss As Double
        Dim Reflectance As Double
        Dim DistanceInKilometers As Double
        Dim DistanceStringRect As Rectangle
        Dim LossStringRect As Rectangle
        Public Sub New()
            font = New Font(familyName:="Ariel", emSize:=7, style:=FontStyle.Regular)
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
            'Draw one type of splice for the schematic, a logical element (pass or fail)
            Dim Sf As New StringFormat
            Dim DistanceString As String
            Dim lossString As String
            Sf.Alignment = StringAlignment.Center
            Sf.LineAlignment = StringAlignment.Center
            DistanceString = (UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm)).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            lossString = Loss.ToString("f3") & " dB"
            If PassOverall = True Then
                g.FillRectangle(Brushes.LightGreen, rect)
            Else
                g.FillRectangle(Brushes.LightPink, rect)
            End If
            g.DrawRectangle(Pens.Black, rect)
            g.DrawString(DistanceString, font, Brushes.Black, DistanceStringRect, Sf)
            ' Loss text colour depends only on the loss result, independently of the fill colour
            ' chosen above.
            If PassLoss Then
                g.DrawString(lossString, font, Brushes.Black, LossStringRect, Sf)
            Else
                g.DrawString(lossString, font, Brushes.Red, LossStringRect, Sf)
            End If
            ' The pulse rises from 60% to 40% of the box height at 40% of its width and drops back
            ' at 60%.
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.6 * rect.Height), x2:=CInt(rect.Left + 0.4 * rect.Width), y2:=CInt(rect.Top + 0.6 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.4 * rect.Width), y1:=CInt(rect.Top + 0.6 * rect.Height), x2:=CInt(rect.Left + 0.4 * rect.Width), y2:=CInt(rect.Top + 0.4 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.4 * rect.Width), y1:=CInt(rect.Top + 0.4 * rect.Height), x2:=CInt(rect.Left + 0.6 * rect.Width), y2:=CInt(rect.Top + 0.4 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.6 * rect.Width), y1:=CInt(rect.Top + 0.4 * rect.Height), x2:=CInt(rect.Left + 0.6 * rect.Width), y2:=CInt(rect.Top + 0.6 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.6 * rect.Width), y1:=CInt(rect.Top + 0.6 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.6 * rect.Height))
        End Sub
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            _event = e
            Loss = e.Loss
            Reflectance = e.Reflectance
            DistanceInKilometers = e.DistanceInKilometers
            ' With checking disabled, all three results count as passing.
            If e.Flags.Pass.Enabled Then
                PassOverall = e.Flags.Pass.Overall
                PassReflectance = e.Flags.Pass.Reflectance
                PassLoss = e.Flags.Pass.Loss
            Else
                PassOverall = True
                PassReflectance = True
                PassLoss = True
            End If
            DistanceStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + 2, right:=rect.Right, bottom:=rect.Top + font.Height + 2)
            LossStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Bottom - font.Height - 2, right:=rect.Right, bottom:=rect.Bottom - 2)
        End Sub
    End Class
    ''' <summary>
    ''' Draws an event with no positive loss as a box whose line steps up instead of down.
    ''' </summary>
    Public Class SchematicItem_Gain                                 'New 2.4 (steal from DG Code)
        Inherits SchematicItem 'publically derives from Item and gets to override 2 methods.
        Dim SpliceLoss As Double
        Dim DistanceInKilometers As Double
        Dim Pass As Boolean
        Dim DistanceStringRect As Rectangle
        Dim LossStringRect As Rectangle
        Public Sub New()
            font = New Font(familyName:="Ariel", emSize:=7, style:=FontStyle.Regular)
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
            'Draw one type of splice for the schematic, a logical element(pass or fail)
            Dim Sf As New StringFormat
            Dim DistanceString As String
            Dim lossString As String
            DistanceString = (UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm)).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)
            lossString = SpliceLoss.ToString("f3") & " dB"
            Sf.Alignment = StringAlignment.Center
            Sf.LineAlignment = StringAlignment.Center

            If Pass = True Then
                g.FillRectangle(Brushes.LightGreen, rect)
            Else
                g.FillRectangle(Brushes.LightPink, rect)
            End If
            g.DrawRectangle(Pens.Black, rect)
            g.DrawString(DistanceString, font, Brushes.Black, DistanceStringRect, Sf)
            If Pass = True Then
                g.DrawString(lossString, font, Brushes.Black, LossStringRect, Sf)
            Else
                g.DrawString(lossString, font, Brushes.Red, LossStringRect, Sf)
            End If

            ' The line climbs from 60% to 40% of the box height across the middle fifth of the
            ' width, the mirror of the splice step.
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.6 * rect.Height), x2:=CInt(rect.Left + 0.4 * rect.Width), y2:=CInt(rect.Top + 0.6 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.4 * rect.Width), y1:=CInt(rect.Top + 0.6 * rect.Height), x2:=CInt(rect.Left + 0.6 * rect.Width), y2:=CInt(rect.Top + 0.4 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.6 * rect.Width), y1:=CInt(rect.Top + 0.4 * rect.Height), x2:=CInt(rect.Left + 0.9 * rect.Width), y2:=CInt(rect.Top + 0.4 * rect.Height))

        End Sub
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            _event = e
            SpliceLoss = e.Loss
            DistanceInKilometers = e.DistanceInKilometers
            If e.Flags.Pass.Enabled = True Then
                Pass = e.Flags.Pass.Overall
            Else
                Pass = True   'Results are either disabled or pass.
            End If
            DistanceStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + 2, right:=rect.Right, bottom:=rect.Top + font.Height + 2)
            LossStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Bottom - font.Height - 2, right:=rect.Right, bottom:=rect.Bottom - 2)

        End Sub
    End Class
    ''' <summary>
    ''' Box type with no drawing and no data; CreateFromTrace does not create it.
    ''' </summary>
    Public Class SchematicItem_Launch
        Inherits SchematicItem 'publically derives from Item and gets to override 2 methods.
        Public Sub New()
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
        End Sub
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
        End Sub
    End Class
    ''' <summary>
    ''' Draws the end of the fiber as a box with its distance from the launch location at the top
    ''' and a line ending at a vertical bar in the middle.
    ''' </summary>
    Public Class SchematicItem_EndOfFiber
        Inherits SchematicItem

        Dim DistanceInKilometers As Double
        Dim Pass As Boolean
        Dim DistanceStringRect As Rectangle
        Public Sub New()
            font = New Font(familyName:="Ariel", emSize:=7, style:=FontStyle.Regular)
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim DistanceString As String
            Dim sf As New StringFormat

            DistanceString = (UoM.Convert_FromKilometers_ToCurrent(DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm)).ToString("f3") & " " & UoM.Get_Printable_Suffix(UoM.GetCurrent)

            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center

            If Pass = True Then
                g.FillRectangle(Brushes.LightGreen, rect)
            Else
                g.FillRectangle(Brushes.LightPink, rect)
            End If
            g.DrawRectangle(Pens.Black, rect)
            g.DrawString(DistanceString, font, Brushes.Black, DistanceStringRect, sf)
            ' The line runs from 10% of the width to the centre, where a bar spanning 30% to 70%
            ' of the height marks the fiber end.
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.1 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.5 * rect.Width), y1:=CInt(rect.Top + 0.3 * rect.Height), x2:=CInt(rect.Left + 0.5 * rect.Width), y2:=CInt(rect.Top + 0.7 * rect.Height))

        End Sub
        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)
            _event = e
            DistanceInKilometers = e.DistanceInKilometers
            ' Pass is always set to true here, so this box is always filled green.
            Pass = True
            DistanceStringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + 2, right:=rect.Right, bottom:=rect.Top + font.Height + 2)
        End Sub
    End Class
    ''' <summary>
    ''' Summary box for the whole link: total ORL at the top and total loss at the bottom, each in
    ''' red when its own test fails, with a line between two vertical bars.
    ''' </summary>
    Public Class SchematicItem_Link
        Inherits SchematicItem

        Dim loss As Double
        Dim ORL As Double
        Dim pass As Boolean
        Dim ORLPass As Boolean
        Dim lossPass As Boolean
        Dim stringRect As Rectangle

        Public Sub New()
            font = New Font(familyName:="Ariel", emSize:=7, style:=FontStyle.Regular)
        End Sub
        Public Overrides Sub Draw(ByRef g As Graphics)
            Dim brush As Brush
            Dim sf As New StringFormat
            Dim lossString As String
            Dim ORLString As String
            ' Two decimals here, against three in the event boxes; for example, a loss of 3.456
            ' shows as "3.46 dB".
            lossString = loss.ToString("f2") & " dB"
            ORLString = ORL.ToString("f2") & " dB ORL"
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center

            If pass = True Then
                g.FillRectangle(Brushes.LightGreen, rect)
            Else
                g.FillRectangle(Brushes.LightPink, rect)
            End If
            g.DrawRectangle(Pens.Black, rect)

            brush = Brushes.Black

            If ORLPass = False Then
                brush = Brushes.Red
            End If
            ' Text areas are worked out from rect on every draw, so unlike the event boxes, the
            ' text follows rect if rect is moved after CreateFromEvent.
            stringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Top + 2, right:=rect.Right, bottom:=rect.Top + 2 + font.Height)
            g.DrawString(ORLString, font, brush, stringRect, sf)

            brush = Brushes.Black
            If lossPass = False Then
                brush = Brushes.Red
            End If
            stringRect = Rectangle.FromLTRB(left:=rect.Left, top:=rect.Bottom - 2 - font.Height, right:=rect.Right, bottom:=rect.Bottom - 2)
            g.DrawString(lossString, font, brush, stringRect, sf)

            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.2 * rect.Width), y1:=CInt(rect.Top + 0.5 * rect.Height), x2:=CInt(rect.Left + 0.8 * rect.Width), y2:=CInt(rect.Top + 0.5 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.8 * rect.Width), y1:=CInt(rect.Top + 0.3 * rect.Height), x2:=CInt(rect.Left + 0.8 * rect.Width), y2:=CInt(rect.Top + 0.7 * rect.Height))
            g.DrawLine(pen:=Pens.Black, x1:=CInt(rect.Left + 0.2 * rect.Width), y1:=CInt(rect.Top + 0.3 * rect.Height), x2:=CInt(rect.Left + 0.2 * rect.Width), y2:=CInt(rect.Top + 0.7 * rect.Height))

        End Sub

        Public Overrides Sub CreateFromEvent(ByRef e As OTDR_Event_Class)

            ' Totals come from the link of the event's parent trace, not from the event's own loss
            ' fields.
            loss = e.ParentTrace.Link.Loss
            ORL = e.ParentTrace.Link.ORL
            ORLPass = e.ParentTrace.Link.ORLPass
            lossPass = e.ParentTrace.Link.LossPass
            ' The box is green only when both the loss test and the ORL test pass.
            pass = lossPass And ORLPass

        End Sub
    End Class

End Class
