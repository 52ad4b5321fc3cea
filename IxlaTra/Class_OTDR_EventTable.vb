''' <summary>
''' Fills and sizes a ListView that tables the events of the parent OTDR's primary trace, with one
''' row per event and eight cells: ID, pass/fail, distance, event loss, cumulative loss,
''' attenuation, reflectance and type. Repopulate builds each row by calling the Repopulate_*
''' helpers in column order; the loss, attenuation and reflectance helpers read the pass/fail cell
''' at index 1, so Repopulate_Pass must run before them. Repopulate_Pass also clears the trace's
''' overall Pass flag whenever a row fails. AutoSize then widens columns to fill the tab, shortening
''' headers and shrinking the font until the table fits. RefreshAllSpliceLossMeasurements recomputes
''' losses and splitter guesses before rebuilding the rows.
''' </summary>
Public Class Class_OTDR_EventTable
    Public ListView As ListView
    Public ParentOTDR As Class_OTDR
    Public Sub New(ByRef lv As ListView, ByVal p As Class_OTDR)
        ListView = lv
        ParentOTDR = p
    End Sub
    ''' <summary>
    ''' Rebuilds the rows first so that AutoSize measures the current cell contents.
    ''' </summary>
    Public Sub Refresh()
        Me.Repopulate()
        Me.AutoSize()
    End Sub
    ''' <summary>
    ''' Only non-span events are recalculated. A loss is read as a splitter when the trace has a PON
    ''' mode set and the loss reaches that mode's first step (2 dB or 3 dB). Each further 3 dB
    ''' doubles the count, up to 32. For example, 6.3 dB gives 4 under PON_2_5_8 (not below 5, below
    ''' 8) and also 4 under PON_3_6_9 (below 9), while 2.5 dB under PON_3_6_9 alone clears both
    ''' flags and sets the count to 0.
    ''' </summary>
    Public Sub RefreshAllSpliceLossMeasurements()
        Dim lf As String = ""
        For Each e As OTDR_Event_Class In ParentOTDR.Graph.PrimaryTrace.Events.Collection
            If e.Flags.Span = False Then
                e.Loss = frmMain.CalculateSpliceLoss(e.Index, lf)
                ' If both PON modes are set on the trace, the 2-5-8 steps are checked first and
                ' win for any loss of 2 dB or more.
                If e.Loss >= 2 And frmMain.OTDR.Graph.PrimaryTrace.PON_2_5_8 = True Then
                    e.Flags.PON_2_5_8 = True
                    e.Flags.PON_3_6_9 = False
                    If e.Loss < 5 Then
                        e.SplitterCount = 2
                    ElseIf e.Loss < 8 Then
                        e.SplitterCount = 4
                    ElseIf e.Loss < 11 Then
                        e.SplitterCount = 8
                    ElseIf e.Loss < 14 Then
                        e.SplitterCount = 16
                    Else
                        e.SplitterCount = 32
                    End If
                ElseIf e.Loss >= 3 And frmMain.OTDR.Graph.PrimaryTrace.PON_3_6_9 = True Then
                    e.Flags.PON_2_5_8 = False
                    e.Flags.PON_3_6_9 = True
                    If e.Loss < 6 Then
                        e.SplitterCount = 2
                    ElseIf e.Loss < 9 Then
                        e.SplitterCount = 4
                    ElseIf e.Loss < 12 Then
                        e.SplitterCount = 8
                    ElseIf e.Loss < 15 Then
                        e.SplitterCount = 16
                    Else
                        e.SplitterCount = 32
                    End If
                Else
                    e.Flags.PON_2_5_8 = False
                    e.Flags.PON_3_6_9 = False
                    e.SplitterCount = 0
                End If
            End If
        Next

        ' Pass/fail is redetermined after the losses change, and only then are the rows rebuilt so
        ' that the pass/fail cells reflect the new losses; column widths are left as they were.
        ParentOTDR.Graph.PrimaryTrace.DeterminePassFail()
        Me.Repopulate()
    End Sub
    ''' <summary>
    ''' Returns the table width when each column except the last is as wide as the larger of its
    ''' header and its content, and the last column is sized to its content alone. Failures of the
    ''' framework resize calls are ignored, so the widths as they stand are used.
    ''' </summary>
    Function AutoSize_Inner() As Integer
        Try
            ' Header-fitted widths are captured first because the content resize that follows
            ' overwrites them.
            ListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        Catch ex As Exception
        End Try
        Dim HeaderWidth(ListView.Columns.Count) As Integer
        For i = 0 To ListView.Columns.Count - 1
            HeaderWidth(i) = ListView.Columns(i).Width
        Next

        Try
            ListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
        End Try
        Dim TotalWidth As Integer = 0
        For i = 0 To ListView.Columns.Count - 2
            If HeaderWidth(i) > ListView.Columns(i).Width Then
                ListView.Columns(i).Width = HeaderWidth(i)
            End If
            TotalWidth += ListView.Columns(i).Width
        Next
        TotalWidth += ListView.Columns(ListView.Columns.Count - 1).Width

        Return TotalWidth
    End Function
    ''' <summary>
    ''' Tries up to seven layouts. After each miss it applies one further shortening step: a short
    ''' pass/fail header, then a short loss header, then a short cumulative header, then font sizes
    ''' 9, 8, 7 and 6. If all seven miss, the last layout stays. Column indexes 1, 3 and 4 are
    ''' assumed to exist.
    ''' </summary>
    Sub AutoSize()
        If ListView.Columns.Count = 0 Then Exit Sub
        If ParentOTDR Is Nothing Then Exit Sub
        If ParentOTDR.Graph.PrimaryTrace Is Nothing Then Exit Sub

        ListView.BeginUpdate()

        ' Full headers and a 10-point font are restored on each call, so a wider tab can undo
        ' earlier shortening.
        ListView.Columns(1).Text = My.Resources.str_Pass__slash__Fail
        ListView.Columns(3).Text = My.Resources.str_Event_Loss
        ListView.Columns(4).Text = My.Resources.str_Cumulative_Loss
        ListView.Font = New Font(ListView.Font.FontFamily.Name, 10)

        Dim TotalWidth As Integer
        For i = 0 To 6
            TotalWidth = AutoSize_Inner()
            ' The target is the tab control's width less 8. For example, with a 800 wide tab and a
            ' total of 700, the spare 792 - 700 - 3 = 89 is divided among 8 columns, giving about
            ' 11 extra each, and the loop stops.
            If TotalWidth < (frmMain.TabControl2.Width - 8) Then
                Dim Change As Integer = (frmMain.TabControl2.Width - 8) - TotalWidth - 3
                Change = Change / ListView.Columns.Count
                For c = 0 To ListView.Columns.Count - 1
                    ListView.Columns(c).Width += (Change)
                Next
                Exit For
            Else
                If i = 0 Then
                    ListView.Columns(1).Text = My.Resources.str_P__slash__F
                ElseIf i = 1 Then
                    ListView.Columns(3).Text = My.Resources.str_Loss
                ElseIf i = 2 Then
                    ListView.Columns(4).Text = My.Resources.str_2__Point
                ElseIf i = 3 Then
                    ListView.Font = New Font(ListView.Font.FontFamily.Name, 9)
                ElseIf i = 4 Then
                    ListView.Font = New Font(ListView.Font.FontFamily.Name, 8)
                ElseIf i = 5 Then
                    ListView.Font = New Font(ListView.Font.FontFamily.Name, 7)
                ElseIf i = 6 Then
                    ListView.Font = New Font(ListView.Font.FontFamily.Name, 6)
                End If
            End If
        Next

        ListView.EndUpdate()
    End Sub
    ''' <summary>
    ''' The rows are cleared before the null check, so a missing primary trace leaves an empty
    ''' table.
    ''' </summary>
    Sub Repopulate()
        ListView.Items.Clear()

        If ParentOTDR.Graph.PrimaryTrace Is Nothing Then Exit Sub

        ' When any event is a receive marker, listing continues past end-of-fiber events;
        ' otherwise it stops right after the first end-of-fiber row.
        Dim DoReceive As Boolean = False
        For Each e As OTDR_Event_Class In ParentOTDR.Graph.PrimaryTrace.Events.Collection
            If e.Flags.Receive = True Then
                DoReceive = True
                Exit For
            End If
        Next
        Dim EventCounter = 1
        ' The flag is reset to passing here and can only be set back to failing by Repopulate_Pass
        ' while the rows are built.
        ParentOTDR.Graph.PrimaryTrace.Pass = True
        For Each e As OTDR_Event_Class In ParentOTDR.Graph.PrimaryTrace.Events.Collection
            If e.Flags.TTI_Link Then
                'This is only added to the setup on the first load of the codes into the viewer
                'so we don't lhave several default sets of the TTI Event
            Else
                Dim n As New ListViewItem
                Dim Name As New ListViewItem.ListViewSubItem
                n.UseItemStyleForSubItems = False
                ' The row's Tag holds the event's Index, which ties the row back to its event.
                n.Tag = e.Index
                Repopulate_ID(e, n, EventCounter)
                Repopulate_Pass(e, n)
                Repopulate_Distance(e, n)
                Repopulate_EventLoss(e, n)
                Repopulate_CumulativeLoss(e, n)
                Repopulate_Attenuation(e, n)
                Repopulate_Reflectance(e, n)
                Repopulate_Type(e, n)
                ListView.Items.Add(n)
                ' Only real events advance the counter. A span that follows Event 1 therefore sees
                ' counter 2 and is labelled "1 - 2".
                If e.Flags.Span = False Then EventCounter += 1
                If e.Flags.EOF = True And DoReceive = False Then Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' A span row is named after the two event numbers on either side of it, from the counter that
    ''' Repopulate keeps, and is shaded to set it apart from event rows.
    ''' </summary>
    Public Sub Repopulate_ID(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem, ByVal eventCounter As Integer)
        If e.Flags.Span = True Then
            n.Text = My.Resources.str_Span + " " + (eventCounter - 1).ToString + " - " + eventCounter.ToString
        Else
            n.Text = My.Resources.str_Event + " " + eventCounter.ToString
        End If
        If e.Flags.Span = True Then n.BackColor = Color.AntiqueWhite

    End Sub
    ''' <summary>
    ''' The pass/fail window runs from the launch event's SpanEndIndex up to, but not including, the
    ''' receive event's Index. If several events qualify, the last one in the collection sets the
    ''' bound. Without launch or receive events the window is 0 to Integer.MaxValue.
    ''' </summary>
    Public Sub Repopulate_Pass(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim Pass As New ListViewItem.ListViewSubItem
        Dim txt As String
        Dim lo As Object = 0
        Dim hi As Object = Integer.MaxValue

        For Each evt As OTDR_Event_Class In ParentOTDR.Graph.PrimaryTrace.Events.Collection
            If evt.Flags.Launch = True Then
                lo = evt.SpanEndIndex
            ElseIf evt.Flags.Receive = True Then
                hi = evt.Index
            End If
        Next

        ' Blank cells are given to end-of-fiber events, to non-span events outside the window and
        ' to events with pass testing disabled; span events ignore the window.
        If e.Flags.EOF = True Then
            txt = ""
        ElseIf e.Index < lo And e.Flags.Span = False Then
            txt = ""
        ElseIf e.Index >= hi And e.Flags.Span = False Then
            txt = ""
        ElseIf e.Flags.Pass.Enabled = False Then
            txt = ""
        ElseIf e.Flags.Span = True And e.Flags.Pass.Overall = True Then
            txt = My.Resources.str_Pass
        ElseIf e.Flags.Pass.Overall = True Then
            txt = My.Resources.str_Pass
        Else
            txt = My.Resources.str_Fail
            ' Any failing row makes the whole trace fail for this rebuild.
            ParentOTDR.Graph.PrimaryTrace.Pass = False
        End If
        Pass = n.SubItems.Add(txt)
        If e.Flags.Span = True Then Pass.BackColor = Color.AntiqueWhite
    End Sub
    Public Sub Repopulate_Distance(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim current As Double
        Dim dist As New ListViewItem.ListViewSubItem

        ' Span distances are shown as stored, while other event positions are measured from the
        ' launch location so that distances start at the end of the launch fiber.
        If e.Flags.Span = True Then
            current = UoM.Convert_FromKilometers_ToCurrent(e.DistanceInKilometers)
        Else
            current = UoM.Convert_FromKilometers_ToCurrent(e.DistanceInKilometers - frmMain.OTDR.Graph.PrimaryTrace.GetLaunchLocationInKm)
        End If
        dist = n.SubItems.Add(FormatNumber(current, 4, TriState.True) + " " + UoM.Get_Printable_Suffix(UoM.GetCurrent))
        If e.Flags.Span = True Then dist.BackColor = Color.AntiqueWhite

    End Sub
    ''' <summary>
    ''' Spans show their two-point loss, and a stored value of -99999 leaves the cell blank. Events
    ''' show their measured loss to three decimals.
    ''' </summary>
    Public Sub Repopulate_EventLoss(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim txt As String
        Dim Loss As New ListViewItem.ListViewSubItem
        Dim Pass As System.Windows.Forms.ListViewItem.ListViewSubItem = n.SubItems(1)

        If e.Flags.Span = True Then
            If e.TwoPoint = -99999 Then
                txt = ""
            Else
                txt = FormatNumber(e.TwoPoint, 3, TriState.True) + " dB"
            End If
        ElseIf e.Flags.EOF = True Then
            txt = ""
        Else
            txt = FormatNumber(e.Loss, 3, TriState.True) + " dB"
        End If
        Loss = n.SubItems.Add(txt)
        ' The loss is marked red only for a failing row whose own loss check failed, so a row
        ' failing on another test keeps a normal loss colour.
        If e.Flags.Span = False And e.Flags.Pass.Loss = False And Pass.Text = My.Resources.str_Fail Then
            'Does this event have a failing loss flag , and is the event a failure?
            'if so show in RED, for failing
            Loss.ForeColor = Color.Red
        End If
        If e.Flags.Span = True Then Loss.BackColor = Color.AntiqueWhite
    End Sub
    Public Sub Repopulate_Attenuation(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim txt As String
        Dim Attenuation As New ListViewItem.ListViewSubItem
        Dim Pass As System.Windows.Forms.ListViewItem.ListViewSubItem = n.SubItems(1)
        ' The stored per-kilometre figure is divided by the kilometre-to-current-unit scale
        ' factor, which gives dB per the unit currently shown.
        Dim dBPerKm As Object = e.dBPerKilometer / UoM.GetScaleFactor(UoM.Unit.KILOMETERS, UoM.GetCurrent)

        ' Only span rows carry an attenuation value; event rows get an empty cell, which is still
        ' added so that later cells keep their column positions.
        If e.Flags.Span = True Then
            If e.dBPerKilometer = -99999 Then
                txt = ""
            Else
                txt = FormatNumber(dBPerKm, 3, TriState.True) + " dB/" + UoM.Get_Printable_Suffix(UoM.GetCurrent)
            End If
        Else
            txt = ""
        End If
        Attenuation = n.SubItems.Add(txt)
        If Pass.Text = My.Resources.str_Fail And e.Flags.Pass.Overall = False Then
            'Does this event have a failing overall flag , and is the event a failure?
            'if so show in RED, for failing
            Attenuation.ForeColor = Color.Red
        End If
        If e.Flags.Span = True Then Attenuation.BackColor = Color.AntiqueWhite
    End Sub
    Public Sub Repopulate_Reflectance(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim txt As String
        Dim Reflectance As New ListViewItem.ListViewSubItem
        Dim Pass As System.Windows.Forms.ListViewItem.ListViewSubItem = n.SubItems(1)

        If e.Flags.Span = True Then
            txt = ""
        ElseIf e.Flags.Reflective = True And e.Reflectance <> 0 Then
            txt = e.Reflectance.ToString + " dB"
        Else
            txt = ""
        End If
        Reflectance = n.SubItems.Add(txt)
        If Pass.Text = My.Resources.str_Fail And e.Flags.Pass.Reflectance = False Then
            'Does this event have a failing reflectance flag , and is the event a failure?
            'if so show in RED, for failing
            Reflectance.ForeColor = Color.Red
        End If
        If e.Flags.Span = True Then Reflectance.BackColor = Color.AntiqueWhite
    End Sub
    ''' <summary>
    ''' Cumulative loss is the drop in trace level from a reference point to the end of this row:
    ''' for a span this is the span end, and for an event it is the start of the next event's span.
    ''' Rows at or before the reference point stay blank.
    ''' </summary>
    Public Sub Repopulate_CumulativeLoss(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim Cum As New ListViewItem.ListViewSubItem
        Dim Txt As String = ""

        Try
            Dim FirstSpanIndex As Integer
            Dim SecondSpanIndex As Integer
            Dim FirstSpanEvent As OTDR_Event_Class = Nothing
            For Each evt As OTDR_Event_Class In ParentOTDR.Graph.PrimaryTrace.Events.Collection
                If evt.Flags.Span = True AndAlso evt.Flags.Launch = True Then
                    FirstSpanEvent = evt
                    Exit For
                End If
            Next

            If FirstSpanEvent IsNot Nothing Then
                ' When a launch span exists, the reference is the span start of the event two
                ' places after it; otherwise it is the span start of the collection's Item(1).
                FirstSpanIndex = (FirstSpanEvent.GetNextEvent.GetNextEvent.SpanBeginIndex)
            Else
                FirstSpanIndex = CType(ParentOTDR.Graph.PrimaryTrace.Events.Collection.Item(1), OTDR_Event_Class).SpanBeginIndex
            End If

            If e.Index > FirstSpanIndex Then
                If e.Flags.Span = True Then
                    SecondSpanIndex = e.SpanEndIndex
                Else
                    If e.GetNextEvent IsNot Nothing Then SecondSpanIndex = e.GetNextEvent.SpanBeginIndex
                End If
                ' Subtracting the later curve level from the earlier one gives a positive dB value
                ' for loss. For example, levels of 12.400 and 9.150 give "3.250 dB".
                Txt = (ParentOTDR.Graph.PrimaryTraceCurve.Item(FirstSpanIndex).Y - ParentOTDR.Graph.PrimaryTraceCurve.Item(SecondSpanIndex).Y).ToString("F3") + " dB"
            End If
        Catch ex As Exception

        Finally
            ' The cell is added in Finally, even after an error, so every row keeps the same
            ' number of cells and the later columns stay aligned.
            Cum = n.SubItems.Add(Txt)
            If e.Flags.Span = True Then Cum.BackColor = Color.AntiqueWhite
        End Try
    End Sub
    ''' <summary>
    ''' The type is picked by priority: span role, then receive or launch, then end-of-fiber kind,
    ''' then splitter size, then reflection, macrobend, and splice or gain by the sign of the loss.
    ''' </summary>
    Public Sub Repopulate_Type(ByRef e As OTDR_Event_Class, ByRef n As ListViewItem)
        Dim txt As String = ""
        Dim T As New ListViewItem.ListViewSubItem

        If e.Flags.Span = True Then
            If e.Flags.Launch = True Then
                txt = My.Resources.str_Launch
            ElseIf e.Flags.Receive = True Then
                txt = My.Resources.str_Receive
            Else
                txt = My.Resources.str_Span
            End If
        ElseIf e.Flags.Receive = True Then
            txt = My.Resources.str_Receive
        ElseIf e.Flags.Launch = True Then
            txt = My.Resources.str_Launch
        ElseIf e.Flags.EOF = True Then
            If e.Flags.Reflective = True And e.Flags.Saturated = True Then
                txt = My.Resources.str_End__Sat__Refl__
            ElseIf e.Flags.Reflective = True Then
                txt = My.Resources.str_End__Reflection_
            ElseIf e.Loss > 0 Then
                txt = My.Resources.str_End__Splice_
            Else
                txt = My.Resources.str_End__Gain_
            End If
        ElseIf e.Flags.PON_3_6_9 = True Or e.Flags.PON_2_5_8 = True Then
            If e.SplitterCount = 2 Then
                txt = My.Resources.str_1x2_Splitter
            ElseIf e.SplitterCount = 4 Then
                txt = My.Resources.str_1x4_Splitter
            ElseIf e.SplitterCount = 8 Then
                txt = My.Resources.str_1x8_Splitter
            ElseIf e.SplitterCount = 16 Then
                txt = My.Resources.str_1x16_Splitter
            ElseIf e.SplitterCount = 32 Then
                txt = My.Resources.str_1x32_Splitter
            ElseIf e.SplitterCount = 64 Then
                txt = My.Resources.str_1x64_Splitter
            End If
        ElseIf e.Flags.Reflective = True And e.Flags.Saturated = True Then
            txt = My.Resources.str_Saturated_Reflection
        ElseIf e.Flags.Reflective = True Then
            txt = My.Resources.str_Connector
        ElseIf e.Flags.Macro = True Then
            txt = My.Resources.str_Macrobend
        ElseIf e.Loss > 0 Then
            txt = My.Resources.str_Splice
        Else
            txt = "Gain"
        End If

        T = n.SubItems.Add(txt)
        If e.Flags.Span = True Then T.BackColor = Color.AntiqueWhite
    End Sub
End Class
