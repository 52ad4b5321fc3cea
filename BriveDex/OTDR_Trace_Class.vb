' Holds one OTDR trace as the program works on it: header values, pass/fail thresholds, trend-data
' limits, the event list, link results, graph points and scope images. The path constructor binds
' a Telcordia_SR4731_File object to a file. Load reads that file and copies it into these fields,
' and Save copies the fields back and writes them. DeterminePassFail grades each event and then
' the whole link, filling Pass and FailReason. It reads Link.Loss, which Calculate_LinkLoss sets
' from the graph points, so link loss must be set before grading.
Imports System.Drawing.Imaging
Imports System.IO
Imports BriveDex.My.Resources

Public Class OTDR_Trace_Class
    ''' <summary>
    ''' Identity of the trace: the = and &lt;&gt; operators compare only this path, and the path
    ''' constructor hands it to the Telcordia file object.
    ''' </summary>
    Public FilePath As String
    Public FileString As String
    ''' <summary>
    ''' Only the path constructor creates this, so a trace built with New() needs it assigned before
    ''' Save, Load or LoadForFileList is called.
    ''' </summary>
    Public TelcordiaFile As Telcordia_SR4731_File
    Public ParentGraph As Class_OTDR_Graph

    'FixtureTesterData--------------------------------------------------------

    Public IOR As String
    Public RangeInMeters As Integer
    'Range feild in Fotector header-------------------------------------------
    Public Structure OTDR_Trace_Range_Struct
        Public InMeters As Double
        Public InKilometers As Double
        Public InMiles As Double
        Public InKilofeet As Double
        Public InFeet As Double
    End Structure
    'Range in different units--------------------------------------------------
    Public Range As OTDR_Trace_Range_Struct
    Public RangeString As String
    Public PulseWidthString As String
    Public PulseWidthInNanoseconds As Integer
    Public WavelengthString As String
    ''' <summary>
    ''' DeterminePassFail passes this to the Util lookups to pick the test standard's link loss and
    ''' attenuation limits for this wavelength.
    ''' </summary>
    Public WavelengthInPicometers As Integer
    Public dBOffset As String
    Public BackScatter As String
    Public CurrentAverage As String
    Public AverageMode As String
    Public TimeStamp As Date
    Public Resolution As String
    Public ASeries As Boolean
    Public ZeroOffset As Integer
    Public UserOffset As Double
    Public DistanceUnit As String
    ''' <summary>
    ''' Converts a data-point index to distance; for example, index 500 at 2.0 m per point gives 1.0
    ''' km in GetLaunchLocationInKm.
    ''' </summary>
    Public MetersPerPoint As Double
    Public HelixFactor As Double
    Public PON_3_6_9 As Boolean
    Public PON_2_5_8 As Boolean

    '------------------------------------------------------------------------------
    'Thresholds-------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Structure OTDR_Trace_Threshold
        Public Enabled As Boolean
        Public Valid As Boolean
        Public Value As Double
    End Structure
    Public Structure OTDR_Trace_Thresholds
        Public SpliceLoss As OTDR_Trace_Threshold
        Public ConnectorLoss As OTDR_Trace_Threshold
        Public Reflectance As OTDR_Trace_Threshold
        Public SystemORL As OTDR_Trace_Threshold
        Public IntegratedORL As OTDR_Trace_Threshold
        Public LinkLoss As OTDR_Trace_Threshold
        Public EOF As OTDR_Trace_Threshold
        Public SpliceDetection As OTDR_Trace_Threshold
        Public ReflectionDetection As OTDR_Trace_Threshold
        ''' <summary>
        ''' Written by DeterminePassFail whenever a test standard or trend file supplies a loss or
        ''' attenuation limit, so other code can show the budget that was applied.
        ''' </summary>
        Public CalculatedLossBudget As Double
    End Structure
    Public Thresholds As OTDR_Trace_Thresholds

    '------------------------------------------------------------------------------
    'Trend Data-------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Structure OTDR_Trace_TrendData
        Public TrendFile As Boolean

        Public ModelNumber As String
        Public SerialNumber As String
        Public VersionNumber As String
        Public TestStandard As String
        Public CalibrationDate As String
        Public LinkLossEnabled As Boolean
        Public LinkLossMax As Single
        Public SpliceLossEnabled As Boolean
        Public SpliceLossMax As Single
        Public ConnectorLossEnabled As Boolean
        Public ConnectorLossMax As Single
        Public SystemORLEnabled As Boolean
        Public SystemORLMax As Single
        Public LengthEnabled As Boolean
        Public LengthMax As Single
        Public AttenuationEnabled As Boolean
        Public AttenuationMax As Single
        Public SpanAttenuationThresholdEnabled As Boolean
        Public SpanAttenuationThreshold As Single
    End Structure
    Public TrendData As OTDR_Trace_TrendData

    'Test Standard---------------------------------------------------
    Public TestStandard As frmMain.TestStandardClass

    'Header-------------------------------------------------------
    Public Header As HeaderInfo

    'Events-------------------------------------------------------
    Public Events As OTDR_Events_Class

    'Link Length---------------------------------------------------------
    Public Link As OTDR_Link_Class

    ''' <summary>
    ''' PointList supplies the Y levels and point count for Calculate_LinkLoss, and CurveItem
    ''' supplies the X positions that DeterminePassFail quotes for failing spans.
    ''' </summary>
    Public Structure OTDR_Trace_ZedGraph_Struct
        Public PointList As ZedGraph.PointPairList
        Public CurveItem As ZedGraph.CurveItem
    End Structure
    Public ZedGraph As OTDR_Trace_ZedGraph_Struct
    ''' <summary>
    ''' Has the same shape as ZedGraph; no code in this class reads it.
    ''' </summary>
    Public Map As OTDR_Trace_ZedGraph_Struct

    Public ActiveCursor As Integer
    Public Zoom As Double
    Public ZoomY As Double
    Public CursorAIndex As Integer
    Public CursorBIndex As Integer
    ''' <summary>
    ''' Nine entries, indexed 0 to 8.
    ''' </summary>
    Public SpliceOffset(0 To 8) As Int32

    Public ScopeImage As Drawing.Bitmap
    Public ScopeImage2 As Drawing.Bitmap

    Public LTSFile As Class_LTS_File
    ''' <summary>
    ''' Both are rebuilt by each DeterminePassFail run; FailReason holds one bullet line per
    ''' failure, joined with CR/LF.
    ''' </summary>
    Public Pass As Boolean
    Public FailReason As String

    ''' <summary>
    ''' Resets header text, images, test standard, thresholds and trend limits to defaults. Events,
    ''' Link, ZedGraph, TelcordiaFile and MetersPerPoint are left untouched, so a cleared trace
    ''' keeps its events and points.
    ''' </summary>
    Public Sub Clear()
        FilePath = Nothing
        IOR = Nothing
        RangeString = Nothing
        PulseWidthString = Nothing
        WavelengthString = Nothing
        WavelengthInPicometers = 0
        dBOffset = Nothing
        BackScatter = Nothing
        CurrentAverage = Nothing
        AverageMode = Nothing
        ASeries = False
        ZeroOffset = 0
        ScopeImage = Nothing
        ScopeImage2 = Nothing
        LTSFile = Nothing
        ' Reset to -99999 rather than 0.
        HelixFactor = -99999
        TestStandard = Nothing


        'Thresholds-----------------------------------
        Thresholds.SpliceLoss.Valid = True
        Thresholds.SpliceLoss.Enabled = True
        Thresholds.SpliceLoss.Value = 0

        Thresholds.ConnectorLoss.Valid = True
        Thresholds.ConnectorLoss.Enabled = True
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
        Thresholds.EOF.Enabled = True
        Thresholds.EOF.Value = 0

        Thresholds.SpliceDetection.Valid = False
        Thresholds.SpliceDetection.Enabled = False
        Thresholds.SpliceDetection.Value = 0

        Thresholds.ReflectionDetection.Valid = False
        Thresholds.ReflectionDetection.Enabled = False
        Thresholds.ReflectionDetection.Value = 0
        Thresholds.CalculatedLossBudget = 0

        'Trend Data------------------------------------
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
    ''' Clear runs first so the threshold defaults are in place, and the event list receives a
    ''' reference back to this trace.
    ''' </summary>
    Public Sub New()
        Call Clear()
        ParentGraph = Nothing
        Events = New OTDR_Events_Class(Me)
        Link = New OTDR_Link_Class
    End Sub
    ''' <summary>
    ''' Only binds the Telcordia file object to the path and does not read it; Load or
    ''' LoadForFileList must follow before the fields hold file data.
    ''' </summary>
    Public Sub New(path As String)
        Call Clear()
        ParentGraph = Nothing
        FilePath = path
        TelcordiaFile = New Telcordia_SR4731_File(FilePath)
        Events = New OTDR_Events_Class(Me)
        Link = New OTDR_Link_Class

    End Sub
    ''' <summary>
    ''' Traces are equal when both are Nothing, when both have no path, or when their paths match.
    ''' With VB string comparison a Nothing path also equals an empty one.
    ''' </summary>
    Public Shared Operator =(Trace1 As OTDR_Trace_Class, Trace2 As OTDR_Trace_Class) As Boolean
        If Trace1 Is Nothing And Trace2 Is Nothing Then Return True
        If Trace1 Is Nothing And Trace2 IsNot Nothing Then Return False
        If Trace1 IsNot Nothing And Trace2 Is Nothing Then Return False

        If Trace1.FilePath Is Nothing And Trace2.FilePath Is Nothing Then Return True

        If Trace1.FilePath = Trace2.FilePath Then
            Return True
        Else
            Return False
        End If
    End Operator
    ''' <summary>
    ''' Mirrors = but needs no separate no-path case, because VB string = already treats a Nothing
    ''' path as equal to another Nothing or empty path.
    ''' </summary>
    Public Shared Operator <>(Trace1 As OTDR_Trace_Class, Trace2 As OTDR_Trace_Class) As Boolean
        If Trace1 Is Nothing And Trace2 Is Nothing Then Return False
        If Trace1 Is Nothing Or Trace2 Is Nothing Then Return True

        If Trace1.FilePath = Trace2.FilePath Then
            Return False
        Else
            Return True
        End If
    End Operator
    ''' <summary>
    ''' Converts this object's fields into the Telcordia structure and writes the file; if
    ''' conversion fails it returns False with err filled by the conversion, and nothing is written.
    ''' </summary>
    Public Overloads Function Save(ByRef err As String) As Boolean
        If TelcordiaFile.ConvertFromInternalTraceFormat(Me, err) = False Then Return False
        TelcordiaFile.Save()
        Return True
    End Function
    ''' <summary>
    ''' Same as the other overload, but any conversion error text is discarded.
    ''' </summary>
    Public Overloads Function Save() As Boolean
        Dim err As String = ""
        If TelcordiaFile.ConvertFromInternalTraceFormat(Me, err) = False Then Return False
        TelcordiaFile.Save()
        Return True
    End Function
    ''' <summary>
    ''' Reads the file, then converts it into this object's fields; a failure at either step returns
    ''' False.
    ''' </summary>
    Public Function Load() As Boolean
        If TelcordiaFile.Load() = False Then Return False
        If TelcordiaFile.ConvertToInternalTraceFormat(Me, CType("", Char())) = False Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Same two-step pattern as Load, but uses the file-list variants of reading and conversion.
    ''' </summary>
    Public Function LoadForFileList() As Boolean
        If TelcordiaFile.LoadForFileList() = False Then Return False
        If TelcordiaFile.ConvertToInternalTraceFormatForFileList(Me, CType("", Char())) = False Then Return False
        Return True
    End Function

    ''' <summary>
    ''' First finds the launch and receive boundaries, then grades each event up to EOF, counting
    ''' connectors and splices. Next it derives link length and attenuation, and finally applies
    ''' link limits from exactly one source, in the priority TestStandard, then TrendData, then
    ''' Thresholds. It needs Link.Loss, Link.DistanceInKilometers, MetersPerPoint and
    ''' ZedGraph.CurveItem already set.
    ''' </summary>
    Public Sub DeterminePassFail()
        '-----------------------------------------------------------------------------------------------------------------
        Dim CountOfReflectances As Integer = 0
        Dim CountOfLosses As Integer = 0
        ' The loop overwrites both values, so each comes from the last matching event in
        ' collection order. The defaults of 0 and Integer.MaxValue mean no event is masked when
        ' there is no launch or receive event.
        Dim IndexOfLastLaunchLevelEvent As Integer = 0
        Dim IndexOfFirstReceiveLevelEvent As Integer = Integer.MaxValue
        FailReason = ""
        For Each evt As OTDR_Event_Class In Events.Collection
            If evt.Flags.Launch Then
                IndexOfLastLaunchLevelEvent = evt.SpanEndIndex
            ElseIf evt.Flags.Receive Then
                IndexOfFirstReceiveLevelEvent = evt.Index
            End If
        Next
        ' Starts as a pass; only failures found below can clear it.
        Pass = True
        'First, count of all the reflectances----------------------------------------------------------------------------
        For Each evt As OTDR_Event_Class In Events.Collection
            ' Events after EOF are neither counted nor graded, and their earlier pass flags stay
            ' as they were.
            If evt.Flags.EOF Then Exit For 'just don't count reflectances and losses after the EOF
            ' Span events are not counted. Reflective events are counted as connectors and the
            ' rest as splices, and these counts feed the attenuation-based budget.
            If evt.Flags.Span = False Then
                If evt.Flags.Reflective Then
                    CountOfReflectances += 1
                Else
                    CountOfLosses += 1
                End If
            End If
            ' Must run before the masking lines below, because those lines override the
            ' Pass.Enabled value this call produces.
            Call evt.DeterminePassStatus()

            'Dont consider events before the last launch level event to be problems
            'Dont consider events after the first receive level event to be problems
            If evt.Index < IndexOfLastLaunchLevelEvent And evt.Flags.Span = False Then evt.Flags.Pass.Enabled = False
            If evt.Index >= IndexOfFirstReceiveLevelEvent And evt.Flags.Span = False Then evt.Flags.Pass.Enabled = False


            ' Only enabled, failing events add messages; in certification mode no text is added
            ' and Pass is not changed by events.
            If evt.Flags.Pass.Enabled And evt.Flags.Pass.Overall = False Then
                If evt.Flags.Span And My.Settings.AnalysisMode_Certification = False Then
                    ' Any exception while reading the curve points or formatting drops only this
                    ' span's message line, and the later checks still run.
                    Try
                        Dim spanbegin As Double
                        Dim spanend As Double
                        ' X values of the span's first and last points, printed with the suffix of
                        ' the current distance unit.
                        spanbegin = CType(Me.ZedGraph.CurveItem.Points(evt.SpanBeginIndex), ZedGraph.PointPairBase).X
                        spanend = CType(Me.ZedGraph.CurveItem.Points(evt.SpanEndIndex), ZedGraph.PointPairBase).X
                        If FailReason <> "" Then FailReason += vbCrLf
                        FailReason += "• Attenuation of "
                        FailReason += Format(evt.dBPerKilometer, "f2")
                        FailReason += str_LossFailExplantion_2_of_3
                        FailReason += Format(TrendData.SpanAttenuationThreshold, "f2")
                        FailReason += " dB/km" + " on span between "
                        FailReason += Format(spanbegin, "f3") + UoM.Get_Printable_Suffix(UoM.GetCurrent)
                        FailReason += " and "
                        FailReason += Format(spanend, "f3") + UoM.Get_Printable_Suffix(UoM.GetCurrent)
                    Catch ex As Exception
                    End Try
                End If
                ' The limit quoted follows the same priority as the link checks: the connector
                ' limit for reflective events, the splice limit for all others.
                If evt.Flags.Pass.Loss = False And My.Settings.AnalysisMode_Certification = False Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_LossFailExplantion_1_of_3
                    FailReason += Format(evt.Loss, "f3")
                    FailReason += str_LossFailExplantion_2_of_3

                    If evt.Flags.Reflective Then
                        If TestStandard IsNot Nothing Then
                            FailReason += Format(TestStandard.maxConnectorLoss.Value, "f3")
                        Else
                            If TrendData.TrendFile Then
                                FailReason += Format(TrendData.ConnectorLossMax, "f3")
                            Else
                                FailReason += Format(Thresholds.ConnectorLoss.Value, "f3")
                            End If
                        End If
                    Else
                        If TestStandard IsNot Nothing Then
                            FailReason += Format(TestStandard.maxSpliceLoss.Value, "f3")
                        Else
                            If TrendData.TrendFile Then
                                FailReason += Format(TrendData.SpliceLossMax, "f3")
                            Else
                                FailReason += Format(Thresholds.SpliceLoss.Value, "f3")
                            End If
                        End If
                    End If
                    FailReason += str_LossFailExplantion_3_of_3
                    ' Distance is measured from the end of the launch span; for example, an event
                    ' at 2.5 km with the launch at 0.5 km prints 2.000 km, converted to the
                    ' current unit.
                    FailReason += Format(UoM.Convert_FromKilometers_ToCurrent(evt.DistanceInKilometers - GetLaunchLocationInKm), "f3") + UoM.Get_Printable_Suffix(UoM.GetCurrent)
                End If

                If evt.Flags.Pass.Reflectance = False And My.Settings.AnalysisMode_Certification = False Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_ReflFailExplantion_1_of_3
                    FailReason += Format(evt.Reflectance, "f1")
                    FailReason += str_ReflFailExplantion_2_of_3
                    ' Quotes Thresholds.Reflectance.Value in every case, whichever limit source is
                    ' active.
                    FailReason += Format(Thresholds.Reflectance.Value, "f1")
                    FailReason += str_ReflFailExplantion_3_of_3
                    FailReason += Format(UoM.Convert_FromKilometers_ToCurrent(evt.DistanceInKilometers - GetLaunchLocationInKm), "f3") + UoM.Get_Printable_Suffix(UoM.GetCurrent)
                End If
                If My.Settings.AnalysisMode_Certification = False Then Pass = False
            End If


        Next

        'Calculate Link Length------------------------------------------------------------------------------------------
        Link.Length = Link.DistanceInKilometers - GetLaunchLocationInKm()


        'Calculate Link Attenuation-------------------------------------------------------------------------------------
        Link.Att = Link.Loss / Link.Length


        'Initilize Link to Pass-----------------------------------------------------------------------------------------
        Link.AttPass = True
        Link.ORLPass = True
        Link.LossPass = True
        Link.LengthPass = True

        'TEST STANDARD THRESHOLDS---------------------------------------------------------------------------------------
        If TestStandard IsNot Nothing Then
            Dim LinkLossEnabled As Boolean = Util.GetMaxLinkLossEnabledFromStandardByWavelength(TestStandard, WavelengthInPicometers)
            Dim LinkLossMax As Double = Util.GetMaxLinkLossFromStandardByWavelength(TestStandard, WavelengthInPicometers)
            Dim LinkAttenuationEnabled As Boolean = Util.GetMaxAttenuationEnabledFromStandardByWavelength(TestStandard, WavelengthInPicometers)
            Dim LinkAttenuationMax As Double = Util.GetMaxAttenuationFromStandardByWavelength(TestStandard, WavelengthInPicometers)

            ' A fixed link loss limit wins over attenuation. For example, with 0.35 dB/km over 10
            ' km, 2 connectors at 0.75 dB and 3 splices at 0.3 dB, the budget is 3.5 + 1.5 + 0.9 =
            ' 5.9 dB.
            If LinkLossEnabled Or LinkAttenuationEnabled Then
                Dim budget As Double = 0
                'Use Link Loss Budget
                If LinkLossEnabled = True Then
                    budget = LinkLossMax
                ElseIf LinkAttenuationEnabled = True Then
                    budget = Link.Length * LinkAttenuationMax
                    If TestStandard.maxConnectorLoss.Enabled = True Then
                        budget += (CountOfReflectances) * TestStandard.maxConnectorLoss.Value
                    End If
                    If TestStandard.maxSpliceLoss.Enabled = True Then
                        budget += (CountOfLosses) * TestStandard.maxSpliceLoss.Value
                    End If
                End If

                Thresholds.CalculatedLossBudget = budget

                If Link.Loss > budget Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_LinkLossFailExplantion_1_of_2
                    FailReason += Format(Link.Loss, "f2")
                    FailReason += str_LinkLossFailExplantion_2_of_2
                    FailReason += Format(budget, "f2")
                    FailReason += " dB"
                    Pass = False
                    ' Pass is False at this point, so this marks the link loss as failed.
                    Link.LossPass = Pass
                End If
            End If

            ' The limit is compared directly with Link.Length, which is in kilometres.
            If TestStandard.maxLength.Enabled = True Then
                If Link.Length > TestStandard.maxLength.Value Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += "• Length of "
                    FailReason += Format(Link.Length, "f2")
                    FailReason += " exceeds threshold of "
                    FailReason += Format(TestStandard.maxLength.Value, "f2")
                    Pass = False
                    Link.LengthPass = Pass
                End If
            End If

            'TREND DATA THRESHOLDS----------------------------------------------------------------------------------------
        ElseIf TrendData.TrendFile Then
            Dim LinkLossEnabled As Boolean = TrendData.LinkLossEnabled
            Dim LinkLossMax As Double = TrendData.LinkLossMax
            Dim LinkAttenuationEnabled As Boolean = TrendData.AttenuationEnabled
            Dim LinkAttenuationMax As Double = TrendData.AttenuationMax

            If LinkLossEnabled Or LinkAttenuationEnabled Then
                Dim budget As Double = 0
                'Use Link Loss Budget
                If LinkLossEnabled = True Then
                    budget = LinkLossMax
                ElseIf LinkAttenuationEnabled = True Then
                    budget = Link.Length * LinkAttenuationMax
                    If TrendData.ConnectorLossEnabled = True Then
                        budget += (CountOfReflectances) * TrendData.ConnectorLossMax
                    End If
                    If TrendData.SpliceLossEnabled = True Then
                        budget += (CountOfLosses) * TrendData.SpliceLossMax
                    End If
                End If

                Thresholds.CalculatedLossBudget = budget

                If Link.Loss > budget Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_LinkLossFailExplantion_1_of_2
                    FailReason += Format(Link.Loss, "f2")
                    FailReason += str_LinkLossFailExplantion_2_of_2
                    FailReason += Format(budget, "f2")
                    FailReason += " dB"
                    Pass = False
                    Link.LossPass = Pass
                End If
            End If

            If TrendData.LengthEnabled = True Then
                If Link.Length > TrendData.LengthMax Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += "• Length of "
                    FailReason += Format(Link.Length, "f2")
                    FailReason += " exceeds threshold of "
                    FailReason += Format(TrendData.LengthMax, "f2")
                    Pass = False
                    Link.LengthPass = Pass
                End If
            End If

            ' Link.ORL is part of the condition, so an ORL of zero skips the check.
            If TrendData.SystemORLEnabled And Link.ORL Then
                ' A lower ORL fails; for example, a limit of 27 dB and a measured 25 dB adds a
                ' failure line.
                If Link.ORL < TrendData.SystemORLMax Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_ORLFailExplanation_1_of_2
                    FailReason += Format(Link.ORL, "f2")
                    FailReason += str_ORLFailExplanation_2_of_2
                    FailReason += Format(TrendData.SystemORLMax, "f2")
                    Pass = False
                    Link.ORLPass = Pass
                End If
            End If

            'NON Trend Metrics Thresholds------------------------------------------------------------------------------

        Else

            'Link Loss/Attenuation Threshold--------------------------------------------------------------------------------------------
            If Thresholds.LinkLoss.Enabled And Thresholds.LinkLoss.Valid Then
                If Link.Loss > Thresholds.LinkLoss.Value Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_LinkLossFailExplantion_1_of_2
                    FailReason += Format(Link.Loss, "f2")
                    FailReason += str_LinkLossFailExplantion_2_of_2
                    FailReason += Format(Thresholds.LinkLoss.Value, "f2")
                    Pass = False
                    Link.LossPass = Pass
                End If
            End If
            'SystemORL Threshold----------------------------------------------------------------------------------------------------
            If Thresholds.SystemORL.Enabled And Thresholds.SystemORL.Valid And Link.ORL Then
                If Link.ORL < Thresholds.SystemORL.Value Then
                    If FailReason <> "" Then FailReason += vbCrLf
                    FailReason += str_ORLFailExplanation_1_of_2
                    FailReason += Format(Link.ORL, "f2")
                    FailReason += str_ORLFailExplanation_2_of_2
                    FailReason += Format(Thresholds.SystemORL.Value, "f2")
                    Pass = False
                    Link.ORLPass = Pass
                End If
            End If

        End If

        '-----------------------------------------------------------------------------------------------------------------

    End Sub
    ''' <summary>
    ''' Returns the first non-span event flagged EOF. If there is none, it returns the last non-span
    ''' event, and Nothing when every event is a span or the list is empty. For example, events A,
    ''' span, B with no EOF give B.
    ''' </summary>
    Public ReadOnly Property EOF As OTDR_Event_Class
        Get
            Dim output As OTDR_Event_Class = Nothing
            For Each evt As OTDR_Event_Class In Events.Collection
                If evt.Flags.Span Then Continue For
                If evt.Flags.EOF Then
                    Return evt
                Else
                    output = evt
                End If

            Next
            Return output
        End Get
    End Property
    ''' <summary>
    ''' Sets Link.Loss to the trace level at the launch point minus the level at the receive point.
    ''' For example, 12.4 dB at launch and 9.1 dB at receive give 3.3 dB.
    ''' </summary>
    Public Sub Calculate_LinkLoss(ByRef t As Telcordia_SR4731_File)
        ' With no events, Link.Loss keeps its previous value.
        If Events.Collection.Count = 0 Then Exit Sub

        Dim LaunchStartIndex As Integer = 0
        Dim ReceiveStartIndex As Integer = 0

        ' Keeps the Index of the last launch-flagged event, because later matches overwrite
        ' earlier ones.
        For i As Integer = 1 To Events.Collection.Count
            If CType(Events.Collection.Item(i), OTDR_Event_Class).Flags.Launch Then
                LaunchStartIndex = CType(Events.Collection.Item(i), OTDR_Event_Class).Index
            End If
        Next

        ' A launch found at index 0 is treated the same as none found. The search then runs from
        ' point 0 to the first non-span event, so when event 1 is a span, a second event must
        ' exist.
        If LaunchStartIndex = 0 Then
            Dim LaunchSearchBeginIndex As Integer = 0
            Dim LaunchSearchEndIndex As Integer = 0
            If CType(Events.Collection.Item(1), OTDR_Event_Class).Flags.Span Then
                LaunchSearchEndIndex = CType(Events.Collection.Item(2), OTDR_Event_Class).Index
            Else
                LaunchSearchEndIndex = CType(Events.Collection.Item(1), OTDR_Event_Class).Index
            End If
            LaunchStartIndex = t.FindLaunchLevelIndex(LaunchSearchBeginIndex, LaunchSearchEndIndex, Me)
        End If


        ' Unlike the launch, the receive point is taken from the span begin of the last
        ' receive-flagged event.
        For i As Integer = 1 To Events.Collection.Count
            If CType(Events.Collection.Item(i), OTDR_Event_Class).Flags.Receive Then
                ReceiveStartIndex = CType(Events.Collection.Item(i), OTDR_Event_Class).SpanBeginIndex
            End If
        Next
        ' Without a receive event, the EOF event is used, or else the last data point, so the loss
        ' covers the whole remaining trace.
        If ReceiveStartIndex = 0 Then
            If EOF Is Nothing Then
                ReceiveStartIndex = Me.ZedGraph.PointList.Count - 1
            Else
                ReceiveStartIndex = EOF.Index
            End If
        End If

        Link.Loss = Me.ZedGraph.PointList(LaunchStartIndex).Y - Me.ZedGraph.PointList(ReceiveStartIndex).Y

    End Sub
    ''' <summary>
    ''' Uses the first launch-flagged event, while DeterminePassFail keeps the last one; returns 0
    ''' when there is no launch event.
    ''' </summary>
    Public Function GetLaunchLocationInDataPoints() As Integer
        For Each evt As OTDR_Event_Class In Events.Collection
            If evt.Flags.Launch Then Return evt.SpanEndIndex
        Next
        Return 0
    End Function
    ''' <summary>
    ''' For example, a launch span ending at point 250 with 4.0 m per point gives 1.0 km; returns 0
    ''' km when there is no launch event.
    ''' </summary>
    Public Function GetLaunchLocationInKm() As Double
        For Each evt As OTDR_Event_Class In Events.Collection
            If evt.Flags.Launch Then
                Return (evt.SpanEndIndex * MetersPerPoint) / 1000.0
            End If
        Next
        Return 0
    End Function

End Class
