' Holds one OTDR trace: its acquisition settings, pass/fail thresholds, trend limits, events, link
' summary and plotted point data, and decides whether the trace passes. A trace built from a path
' wraps a Telcordia_SR4731_File. Load reads that file and fills this object's fields, while Save
' copies the fields back into it before writing. Calculate_LinkLoss sets Link.Loss from the
' plotted curve, and DeterminePassFail reads Link.Loss, the events and whichever limits are active
' to set Pass, FailReason and the Link pass flags. So Calculate_LinkLoss has to run first for the
' loss checks to see a current value. The launch event's position offsets every reported distance
' and the link length.
Imports System
Imports System.Windows.Forms
Imports System.IO
Imports ZedGraph
Public Class OTDR_Trace_Class

    ''' <summary>
    ''' The same range expressed in several length units, so each display unit can read its own
    ''' field without converting.
    ''' </summary>
    Public Structure OTDR_Trace_Range_Struct
        Dim InMeters As Double
        Dim InKilometers As Double
        Dim InMiles As Double
        Dim InKilofeet As Double
        Dim InFeet As Double
    End Structure

    ''' <summary>
    ''' A single limit. DeterminePassFail's fallback branch applies a limit only when both Enabled
    ''' and Valid are True.
    ''' </summary>
    Public Structure OTDR_Trace_Threshold
        Dim Enabled As Boolean
        Dim Valid As Boolean
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' The limits used when neither a test standard nor trend data is active. CalculatedLossBudget
    ''' is an output that DeterminePassFail writes, not an input limit.
    ''' </summary>
    Public Structure OTDR_Trace_Thresholds
        Dim SpliceLoss As OTDR_Trace_Threshold
        Dim ConnectorLoss As OTDR_Trace_Threshold
        Dim Reflectance As OTDR_Trace_Threshold
        Dim SystemORL As OTDR_Trace_Threshold
        Dim IntegratedORL As OTDR_Trace_Threshold
        Dim LinkLoss As OTDR_Trace_Threshold
        Dim EOF As OTDR_Trace_Threshold
        Dim SpliceDetection As OTDR_Trace_Threshold
        Dim ReflectionDetection As OTDR_Trace_Threshold
        Dim CalculatedLossBudget As Double
    End Structure

    ''' <summary>
    ''' Limits carried by a trend file. DeterminePassFail uses them in place of Thresholds when
    ''' TrendFile is True and no TestStandard is set.
    ''' </summary>
    Public Structure OTDR_Trace_TrendData
        Dim TrendFile As Boolean
        Dim ModelNumber As String
        Dim SerialNumber As String
        Dim VersionNumber As String
        Dim TestStandard As String
        Dim CalibrationDate As String
        Dim LinkLossEnabled As Boolean
        Dim LinkLossMax As Single
        Dim SpliceLossEnabled As Boolean
        Dim SpliceLossMax As Single
        Dim ConnectorLossEnabled As Boolean
        Dim ConnectorLossMax As Single
        Dim SystemORLEnabled As Boolean
        Dim SystemORLMax As Single
        Dim LengthEnabled As Boolean
        Dim LengthMax As Single
        Dim AttenuationEnabled As Boolean
        Dim AttenuationMax As Single
        Dim SpanAttenuationThresholdEnabled As Boolean
        Dim SpanAttenuationThreshold As Single
    End Structure


    ''' <summary>
    ''' Pairs the plotted points with their curve. DeterminePassFail reads X distances from
    ''' CurveItem.Points, and Calculate_LinkLoss reads Y levels from PointList, so both must index
    ''' the same samples.
    ''' </summary>
    Public Structure OTDR_Trace_ZedGraph_Struct
        Dim PointList As PointPairList
        Dim CurveItem As CurveItem
    End Structure

    Public FilePath As String
    Public FileString As String
    Public TelcordiaFile As Telcordia_SR4731_File
    Public ParentGraph As Class_OTDR_Graph

    Public IOR As String
    Public RangeInMeters As Integer
    Public Range As OTDR_Trace_Range_Struct
    Public RangeString As String
    Public PulseWidthString As String
    Public PulseWidthInNanoseconds As Integer
    Public WavelengthString As String
    Public WavelengthInPicometers As Integer
    Public dBOffset As String
    Public BackScatter As String
    Public CurrentAverage As String
    Public AverageMode As String
    Public TimeStamp As DateTime
    Public Resolution As String
    Public ASeries As Boolean
    Public ZeroOffset As Integer
    Public UserOffset As Double
    Public DistanceUnit As String
    Public MetersPerPoint As Double
    Public HelixFactor As Double
    Public PON_3_6_9 As Boolean
    Public PON_2_5_8 As Boolean
    Public Thresholds As OTDR_Trace_Thresholds
    Public TestStandard As frmMain.TestStandardClass
    Public Header As HeaderInfo
    Public Events As OTDR_Events_Class
    Public Link As OTDR_Link_Class
    Public ZedGraph As OTDR_Trace_ZedGraph_Struct
    Public Map As OTDR_Trace_ZedGraph_Struct

    Public ActiveCursor As Integer
    Public Zoom As Double
    Public ZoomY As Double
    Public CursorAIndex As Integer
    Public CursorBIndex As Integer
    ''' <summary>
    ''' Declared with upper bound 8, so it holds nine elements, indexes 0 through 8.
    ''' </summary>
    Public SpliceOffset(8) As Integer

    Public ScopeImage As Bitmap
    Public ScopeImage2 As Bitmap
    Public LTSFile As Class_LTS_File

    Public Pass As Boolean
    Public FailReason As String
    Public TrendData As OTDR_Trace_TrendData

    ''' <summary>
    ''' Resets the per-file settings, thresholds and trend data to defaults. Fields not named here,
    ''' such as Range, MetersPerPoint, Events, Link and the span attenuation trend fields, keep
    ''' their current values.
    ''' </summary>
    Public Sub Clear()
        FilePath = Nothing
        IOR = Nothing
        RangeString = Nothing
        PulseWidthString = Nothing
        WavelengthString = Nothing
        ' Assigning Nothing to value-type fields such as this Integer and the Boolean ASeries sets
        ' them to 0 or False.
        WavelengthInPicometers = Nothing
        dBOffset = Nothing
        BackScatter = Nothing
        CurrentAverage = Nothing
        AverageMode = Nothing
        ASeries = Nothing
        ZeroOffset = Nothing
        ScopeImage = Nothing
        ScopeImage2 = Nothing
        LTSFile = Nothing
        ' HelixFactor gets the fixed value -99999 here, not the type's default of zero.
        HelixFactor = -99999
        TestStandard = Nothing

        ' Splice loss, connector loss, reflectance and EOF start enabled and valid. The ORL, link
        ' loss and detection limits start disabled, so the fallback link checks in
        ' DeterminePassFail are off until a caller enables them.
        Thresholds.SpliceLoss.Valid = True
        Thresholds.SpliceLoss.Enabled = True 'Because this seems to be the most typical action
        Thresholds.SpliceLoss.Value = 0
        Thresholds.ConnectorLoss.Valid = True
        Thresholds.ConnectorLoss.Enabled = True 'Because this seems to be the most typical action
        Thresholds.ConnectorLoss.Value = 0

        Thresholds.Reflectance.Valid = True
        Thresholds.Reflectance.Enabled = True
        Thresholds.Reflectance.Value = 0

        Thresholds.SystemORL.Valid = False
        Thresholds.SystemORL.Enabled = False
        Thresholds.SystemORL.Value = 0

        Thresholds.IntegratedORL.Valid = False
        Thresholds.IntegratedORL.Enabled = False
        Thresholds.IntegratedORL.Value = 0

        Thresholds.LinkLoss.Valid = False
        Thresholds.LinkLoss.Enabled = False
        Thresholds.LinkLoss.Value = 0

        Thresholds.EOF.Valid = True
        Thresholds.EOF.Enabled = True 'Must remain enabled according to telcordia
        Thresholds.EOF.Value = 0

        Thresholds.SpliceDetection.Valid = False
        Thresholds.SpliceDetection.Enabled = False
        Thresholds.SpliceDetection.Value = 0

        Thresholds.ReflectionDetection.Valid = False
        Thresholds.ReflectionDetection.Enabled = False
        Thresholds.ReflectionDetection.Value = 0

        Thresholds.CalculatedLossBudget = 0

        TrendData.TrendFile = False
        TrendData.CalibrationDate = ""
        TrendData.ModelNumber = ""
        TrendData.SerialNumber = ""
        TrendData.TestStandard = ""
        TrendData.VersionNumber = ""
        TrendData.LinkLossEnabled = False
        TrendData.SpliceLossEnabled = False
        TrendData.ConnectorLossEnabled = False
        TrendData.SystemORLEnabled = False
        TrendData.LengthEnabled = False
        TrendData.AttenuationEnabled = False
        TrendData.LinkLossMax = 0
        TrendData.SpliceLossMax = 0
        TrendData.ConnectorLossMax = 0
        TrendData.SystemORLMax = 0
        TrendData.LengthMax = 0
        TrendData.AttenuationMax = 0

    End Sub

    ''' <summary>
    ''' Builds an empty trace with no backing file. TelcordiaFile stays unset, so Save and Load need
    ''' the path constructor or a TelcordiaFile assigned later.
    ''' </summary>
    Public Sub New()
        Clear()
        ParentGraph = Nothing
        Events = New OTDR_Events_Class(Me)
        Link = New OTDR_Link_Class
    End Sub

    ''' <summary>
    ''' Clear runs before FilePath is assigned, so the path given here is not wiped. The
    ''' Telcordia_SR4731_File is created at once, but nothing is read from disk until Load or
    ''' LoadForFileList is called.
    ''' </summary>
    Public Sub New(ByVal path As String)
        Clear()
        ParentGraph = Nothing
        FilePath = path
        TelcordiaFile = New Telcordia_SR4731_File(FilePath)
        Events = New OTDR_Events_Class(Me)
        Link = New OTDR_Link_Class
    End Sub

    ''' <summary>
    ''' Traces compare equal by FilePath alone, not by content. Two Nothing references are equal,
    ''' and a Nothing reference never equals a real trace. Two traces with no path are treated as
    ''' the same template.
    ''' </summary>
    Public Shared Operator =(ByVal Trace1 As OTDR_Trace_Class, ByVal Trace2 As OTDR_Trace_Class) As Boolean
        If (Trace1 Is Nothing) And (Trace2 Is Nothing) Then
            Return True
        ElseIf (Trace1 Is Nothing) And (Trace2 IsNot Nothing) Then
            Return False
        ElseIf (Trace1 IsNot Nothing) And (Trace2 Is Nothing) Then
            Return False
        ElseIf (Trace1.FilePath Is Nothing) And (Trace2.FilePath Is Nothing) Then
            Return True 'These are both templates, so they are equal.
        ElseIf Trace1.FilePath = Trace2.FilePath Then
            Return True
        Else
            Return False
        End If
    End Operator

    ''' <summary>
    ''' When either side is Nothing, this defers to the = operator. Otherwise it compares paths with
    ''' the same string rules, so it gives the opposite of = in each case.
    ''' </summary>
    Public Shared Operator <>(ByVal Trace1 As OTDR_Trace_Class, ByVal Trace2 As OTDR_Trace_Class) As Boolean
        If (Trace1 Is Nothing) Or (Trace2 Is Nothing) Then Return Not (Trace1 = Trace2)
        If Trace1.FilePath = Trace2.FilePath Then
            Return False
        Else
            Return True
        End If
    End Operator

    ''' <summary>
    ''' Copies this object's fields into TelcordiaFile first. If that conversion fails, nothing is
    ''' written, False is returned and err carries the reason. Otherwise the file is saved and True
    ''' is returned.
    ''' </summary>
    Public Function Save(ByRef err As String) As Boolean
        If Not TelcordiaFile.ConvertFromInternalTraceFormat(Me, err) Then Return False
        TelcordiaFile.Save()
        Return True
    End Function

    ''' <summary>
    ''' Same as the overload above, but any conversion message is discarded.
    ''' </summary>
    Public Function Save() As Boolean
        Dim err As String = ""
        If Not TelcordiaFile.ConvertFromInternalTraceFormat(Me, err) Then Return False
        TelcordiaFile.Save()
        Return True
    End Function

    ''' <summary>
    ''' Reads the file from disk, then copies its contents into this object's fields. It returns
    ''' False if either step fails.
    ''' </summary>
    Public Function Load() As Boolean
        If Not TelcordiaFile.Load Then Return False
        If Not TelcordiaFile.ConvertToInternalTraceFormat(Me, New String("")) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Uses the file-list variants of loading and conversion.
    ''' </summary>
    Public Function LoadForFileList() As Boolean
        If Not TelcordiaFile.LoadForFileList Then Return False
        If Not TelcordiaFile.ConvertToInternalTraceFormatForFileList(Me, New String("")) Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Sets Pass, FailReason and the Link pass flags from per-event results and link-level limits.
    ''' Event messages and the per-event Pass change are skipped in certification analysis mode.
    ''' Link limits come from the first source that exists, in this priority: TestStandard, then
    ''' trend data, then Thresholds.
    ''' </summary>
    Public Sub DeterminePassFail()
        Dim numReflectiveSplices As Integer = 0
        Dim numSplices As Integer = 0
        Dim LaunchEndIndex As Integer = 0
        ' The MaxValue default means that, with no receive event, the receive exclusion below
        ' never matches.
        Dim ReceiveStartIndex As Integer = Integer.MaxValue

        FailReason = ""

        ' If several events carry the Launch or Receive flag, the last one in the collection
        ' decides the boundary.
        For Each myEvent As OTDR_Event_Class In Events.Collection
            If myEvent.Flags.Launch Then
                LaunchEndIndex = myEvent.SpanEndIndex
            ElseIf myEvent.Flags.Receive Then
                ReceiveStartIndex = myEvent.Index
            End If
        Next


        Pass = True
        For Each myEvent As OTDR_Event_Class In Events.Collection

            ' Events after the EOF event are neither counted nor judged.
            If myEvent.Flags.EOF Then Exit For

            'Add up reflective and non-reflective events
            If myEvent.Flags.Span = False Then
                If myEvent.Flags.Reflective Then
                    numReflectiveSplices += 1
                Else
                    numSplices += 1
                End If
            End If

            ' The event's own pass status is computed first, and the lines below may then switch
            ' its Pass.Enabled off. That means launch and receive reflections never fail the
            ' trace.
            myEvent.DeterminePassStatus()

            If myEvent.Index < LaunchEndIndex And myEvent.Flags.Span = False Then
                myEvent.Flags.Pass.Enabled = False 'Disable the LAUNCH event
            End If
            If myEvent.Index >= ReceiveStartIndex And myEvent.Flags.Span = False Then
                myEvent.Flags.Pass.Enabled = False 'Disable the RECEIVE event
            End If

            If myEvent.Flags.Pass.Enabled = True And Not myEvent.Flags.Pass.Overall Then

                ' Span events fail on attenuation. The message gives the span ends as plotted X
                ' values. Any exception from the point lookups drops this span's message, but the
                ' span still counts against Pass below.
                If myEvent.Flags.Span And Not My.Settings.AnalysisMode_Certification Then
                    Try
                        Dim SpanBeginInKm As Double = ZedGraph.CurveItem.Points(myEvent.SpanBeginIndex).X
                        Dim SpanEndInKm As Double = ZedGraph.CurveItem.Points(myEvent.SpanEndIndex).X
                        If FailReason <> "" Then FailReason &= vbNewLine
                        FailReason &= "• Attenuation of "
                        FailReason &= Format(myEvent.dBPerKilometer, "f2")
                        FailReason &= My.Resources.str_LossFailExplantion_2_of_3
                        FailReason &= Format(TrendData.SpanAttenuationThreshold, "f2")
                        FailReason &= " dB/km on span between "
                        FailReason &= Format(SpanBeginInKm, "f3") & UoM.Get_Printable_Suffix(UoM.GetCurrent)
                        FailReason &= " and "
                        FailReason &= Format(SpanEndInKm, "f3") & UoM.Get_Printable_Suffix(UoM.GetCurrent)
                    Catch ex As Exception
                    End Try
                End If


                ' The limit quoted in the message follows the same priority as the link checks:
                ' standard, then trend data, then Thresholds. The connector limit is used for
                ' reflective events and the splice limit for the others.
                If myEvent.Flags.Pass.Loss = False And Not My.Settings.AnalysisMode_Certification Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= My.Resources.str_LossFailExplantion_1_of_3
                    FailReason &= Format(myEvent.Loss, "f3")
                    FailReason &= My.Resources.str_LossFailExplantion_2_of_3
                    If myEvent.Flags.Reflective Then
                        If TestStandard IsNot Nothing Then
                            FailReason &= Format(TestStandard.maxConnectorLoss.Value, "f3")
                        ElseIf TrendData.TrendFile = True Then
                            FailReason &= Format(TrendData.ConnectorLossMax, "f3")
                        Else
                            FailReason &= Format(Thresholds.ConnectorLoss.Value, "f3")
                        End If

                    Else
                        If TestStandard IsNot Nothing Then
                            FailReason &= Format(TestStandard.maxSpliceLoss.Value, "f3")
                        ElseIf TrendData.TrendFile = True Then
                            FailReason &= Format(TrendData.SpliceLossMax, "f3")
                        Else
                            FailReason &= Format(Thresholds.SpliceLoss.Value, "f3")
                        End If

                    End If
                    FailReason &= My.Resources.str_LossFailExplantion_3_of_3
                    ' The distance is measured from the end of the launch span. For example, an
                    ' event at 3.2 km with launch ending at 1.0 km is reported as 2.2 km,
                    ' converted to the current unit.
                    FailReason &= Format(UoM.Convert_FromKilometers_ToCurrent(myEvent.DistanceInKilometers - GetLaunchLocationInKm), "f3") & UoM.Get_Printable_Suffix(UoM.GetCurrent)
                End If

                If myEvent.Flags.Pass.Reflectance = False And Not My.Settings.AnalysisMode_Certification Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= My.Resources.str_ReflFailExplantion_1_of_3
                    FailReason &= Format(myEvent.Reflectance, "f1")
                    FailReason &= My.Resources.str_ReflFailExplantion_2_of_3
                    ' Unlike the loss message, the reflectance limit is always taken from
                    ' Thresholds, whichever source is active.
                    FailReason &= Format(Thresholds.Reflectance.Value, "f1")
                    FailReason &= My.Resources.str_ReflFailExplantion_3_of_3
                    FailReason &= Format(UoM.Convert_FromKilometers_ToCurrent(myEvent.DistanceInKilometers - GetLaunchLocationInKm()), "f3") & UoM.Get_Printable_Suffix(UoM.GetCurrent)
                End If
                If Not My.Settings.AnalysisMode_Certification Then Pass = False
            End If
        Next

        'Check link loss
        Link.Length = Link.DistanceInKilometers - GetLaunchLocationInKm()
        ' Link.Loss must already be set, normally by Calculate_LinkLoss. If the link distance
        ' equals the launch location, the length is zero and so is the divisor here.
        Link.Att = Link.Loss / Link.Length

        ' All link flags start as passed, and each branch below only clears the one it checks.
        Link.AttPass = True
        Link.ORLPass = True
        Link.LossPass = True
        Link.LengthPass = True

        If TestStandard IsNot Nothing Then
            Dim maxLinkLossEnabled As Boolean = Util.GetMaxLinkLossEnabledFromStandardByWavelength(TestStandard, WavelengthInPicometers)
            Dim maxLinkLoss As Double = Util.GetMaxLinkLossFromStandardByWavelength(TestStandard, WavelengthInPicometers)
            Dim maxAttenuationEnabled As Boolean = Util.GetMaxAttenuationEnabledFromStandardByWavelength(Me.TestStandard, Me.WavelengthInPicometers)
            Dim maxAttenuation As Double = Util.GetMaxAttenuationFromStandardByWavelength(Me.TestStandard, Me.WavelengthInPicometers)

            If (maxLinkLossEnabled Or maxAttenuationEnabled) Then

                Dim LinkLossBudget As Double = 0
                ' A fixed link loss limit takes precedence. Otherwise the budget is built from
                ' attenuation plus per-event allowances. For example, 10 km × 0.35 dB/km = 3.5,
                ' plus 2 reflective × 0.75 = 1.5, plus 3 splices × 0.3 = 0.9, gives a 5.9 dB
                ' budget, and a link loss of 6.2 dB fails.
                If maxLinkLossEnabled Then
                    LinkLossBudget = maxLinkLoss
                ElseIf maxAttenuationEnabled Then
                    LinkLossBudget = Link.Length * maxAttenuation
                    If TestStandard.maxConnectorLoss.Enabled Then LinkLossBudget += (numReflectiveSplices * TestStandard.maxConnectorLoss.Value)
                    If TestStandard.maxSpliceLoss.Enabled Then LinkLossBudget += (numSplices * TestStandard.maxSpliceLoss.Value)
                End If

                ' Stored so the budget actually applied can be read after the check.
                Thresholds.CalculatedLossBudget = LinkLossBudget

                If Link.Loss > LinkLossBudget Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= My.Resources.str_LinkLossFailExplantion_1_of_2
                    FailReason &= Format(Link.Loss, "f2")
                    FailReason &= My.Resources.str_LinkLossFailExplantion_2_of_2
                    FailReason &= Format(LinkLossBudget, "f2")
                    FailReason &= " dB"
                    Pass = False
                    Link.LossPass = False
                End If
            End If

            ' A length failure returns at once. In this branch nothing follows it, and no ORL
            ' limit is checked under a test standard.
            If TestStandard.maxLength.Enabled Then
                If Link.Length > TestStandard.maxLength.Value Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= "• Length of "
                    FailReason &= Format(Link.Length, "f2")
                    FailReason &= " exceeds threshold of "
                    FailReason &= Format(TestStandard.maxLength.Value, "f2")
                    Pass = False
                    Link.LengthPass = False
                    Exit Sub
                End If
            End If

        ElseIf TrendData.TrendFile = True Then

            ' This has the same budget rule as the test-standard branch, but with the trend file's
            ' limits and enable flags.
            If TrendData.LinkLossEnabled Or TrendData.AttenuationEnabled Then

                Dim LinkLossBudget As Double = 0
                If TrendData.LinkLossEnabled Then
                    LinkLossBudget = TrendData.LinkLossMax
                ElseIf TrendData.AttenuationEnabled Then
                    LinkLossBudget = Link.Length * TrendData.AttenuationMax
                    If TrendData.ConnectorLossEnabled Then LinkLossBudget += (numReflectiveSplices * TrendData.ConnectorLossMax)
                    If TrendData.SpliceLossEnabled Then LinkLossBudget += (numSplices * TrendData.SpliceLossMax)
                End If

                Thresholds.CalculatedLossBudget = LinkLossBudget

                If Link.Loss > LinkLossBudget Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= My.Resources.str_LinkLossFailExplantion_1_of_2
                    FailReason &= Format(Link.Loss, "f2")
                    FailReason &= My.Resources.str_LinkLossFailExplantion_2_of_2
                    FailReason &= Format(LinkLossBudget, "f2")
                    FailReason &= " dB"
                    Pass = False
                    Link.LossPass = False
                End If
            End If
            If TrendData.LengthEnabled Then
                If Link.Length > TrendData.LengthMax Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= "• Length of "
                    FailReason &= Format(Link.Length, "f2")
                    FailReason &= " exceeds threshold of "
                    FailReason &= Format(TrendData.LengthMax, "f2")
                    Pass = False
                    Link.LengthPass = False
                End If
            End If
            ' ORL fails when it is lower than the limit. The check runs only when Link.ORL
            ' converts to True, that is, when it is non-zero. A failure here returns at once.
            If TrendData.SystemORLEnabled And Link.ORL AndAlso Link.ORL < TrendData.SystemORLMax Then
                If FailReason <> "" Then FailReason &= vbNewLine
                FailReason &= My.Resources.str_ORLFailExplanation_1_of_2
                FailReason &= Format(Link.ORL, "f2")
                FailReason &= My.Resources.str_ORLFailExplanation_2_of_2
                FailReason &= Format(TrendData.SystemORLMax, "f2")
                Pass = False
                Link.ORLPass = False
                Exit Sub
            End If


        ElseIf Thresholds.LinkLoss.Enabled And Thresholds.LinkLoss.Valid Then
            ' This fallback branch is reached only when LinkLoss is both enabled and valid. As a
            ' result, the system ORL limit below is checked only in that case too.
            If Link.Loss > Thresholds.LinkLoss.Value Then
                If FailReason <> "" Then FailReason &= vbNewLine
                FailReason &= My.Resources.str_LinkLossFailExplantion_1_of_2
                FailReason &= Format(Link.Loss, "f2")
                FailReason &= My.Resources.str_LinkLossFailExplantion_2_of_2
                FailReason &= Format(Thresholds.LinkLoss.Value, "f2")
                Pass = False
                Link.LossPass = False
            End If
            If Thresholds.SystemORL.Enabled And Thresholds.SystemORL.Valid And Link.ORL Then
                If Link.ORL < Thresholds.SystemORL.Value Then
                    If FailReason <> "" Then FailReason &= vbNewLine
                    FailReason &= My.Resources.str_ORLFailExplanation_1_of_2
                    FailReason &= Format(Link.ORL, "f2")
                    FailReason &= My.Resources.str_ORLFailExplanation_2_of_2
                    FailReason &= Format(Thresholds.SystemORL.Value, "f2")
                    Pass = False
                    Link.ORLPass = False
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first non-span event flagged EOF. If none is flagged, it returns the last
    ''' non-span event, and if there are no non-span events it returns Nothing.
    ''' </summary>
    Public ReadOnly Property EOF() As OTDR_Event_Class
        Get
            Dim prevEventPointer As OTDR_Event_Class = Nothing
            For Each EventPointer As OTDR_Event_Class In Events.Collection
                If Not EventPointer.Flags.Span Then
                    If EventPointer.Flags.EOF Then Return EventPointer
                    prevEventPointer = EventPointer
                End If
            Next
            Return prevEventPointer
        End Get
    End Property

    ''' <summary>
    ''' Sets Link.Loss to the drop in plotted level between the launch point and the receive point.
    ''' For example, 12.4 dB at idx1 and 4.1 dB at idx2 give 8.3 dB. The file t is used only to
    ''' search for a launch level when no launch event exists.
    ''' </summary>
    Public Sub Calculate_LinkLoss(ByRef t As Telcordia_SR4731_File)
        Dim idx1 As Integer = 0
        Dim idx2 As Integer = 0

        If Events.Collection.Count = 0 Then Exit Sub

        ' Events.Collection is indexed from 1. As in DeterminePassFail, the last launch event
        ' found wins.
        For idx As Integer = 1 To Events.Collection.Count
            If CType(Events.Collection(idx), OTDR_Event_Class).Flags.Launch = True Then
                idx1 = CType(Events.Collection(idx), OTDR_Event_Class).Index
            End If
        Next
        ' An index of 0, whether there is no launch event or the launch event sits at index 0,
        ' triggers a search between point 0 and the first non-span event. That lookup reads the
        ' second item when the first is a span, so it needs at least two events in that case.
        If idx1 = 0 Then
            Dim min As Integer = 0
            Dim max As Integer = 0

            If CType(Events.Collection(1), OTDR_Event_Class).Flags.Span Then
                max = CType(Events.Collection(2), OTDR_Event_Class).Index
            Else
                max = CType(Events.Collection(1), OTDR_Event_Class).Index
            End If
            idx1 = t.FindLaunchLevelIndex(min, max, Me)
        End If
        ' The receive point is where the span before the receive event begins, so the receive
        ' event's own loss is excluded.
        For idx As Integer = 1 To Events.Collection.Count
            If CType(Events.Collection(idx), OTDR_Event_Class).Flags.Receive = True Then
                idx2 = CType(Events.Collection(idx), OTDR_Event_Class).SpanBeginIndex
            End If
        Next
        ' With no receive event, the EOF event's index is used, or the last plotted point if EOF
        ' finds no event.
        If idx2 = 0 Then
            If EOF Is Nothing Then
                idx2 = ZedGraph.PointList.Count - 1
            Else
                idx2 = EOF.Index
            End If
        End If
        Link.Loss = ZedGraph.PointList(idx1).Y - ZedGraph.PointList(idx2).Y

    End Sub

    ''' <summary>
    ''' Uses the first launch event, unlike the loops elsewhere that keep the last one. It returns
    ''' the end of its span in data points, or 0 when there is no launch event.
    ''' </summary>
    Public Function GetLaunchLocationInDataPoints() As Integer
        For Each myEvent As OTDR_Event_Class In Events.Collection
            If myEvent.Flags.Launch Then
                Return myEvent.SpanEndIndex
            End If
        Next
        Return 0 'No launch event exists
    End Function

    ''' <summary>
    ''' Converts the launch span's end index to kilometres. For example, 2000 points × 0.5 m per
    ''' point = 1000 m, which is 1 km. It returns 0 with no launch event, so distances are then
    ''' taken from the trace start.
    ''' </summary>
    Public Function GetLaunchLocationInKm() As Double
        For Each myEvent As OTDR_Event_Class In Events.Collection
            If myEvent.Flags.Launch Then
                Return ((myEvent.SpanEndIndex * Me.MetersPerPoint) / 1000)
            End If
        Next
        Return 0 'No launch event exists
    End Function

End Class
