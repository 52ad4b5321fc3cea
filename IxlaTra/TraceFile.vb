''' <summary>
''' EventTableEntry holds one event's numeric results, their display labels and pass flags.
''' TraceFile holds a trace's settings, mostly as strings, along with thresholds and two Collections
''' of entries, EventTable and LinkTable. The constructor runs Clear to reset the settings. CopyFrom
''' copies the settings and refills both tables with the source's entry objects. The = and &lt;&gt;
''' operators compare two traces only by FilePath, handling Nothing on either side.
''' </summary>
Public Class EventTableEntry

    Public Distance As Double
    Public SpliceLoss As Double
    Public TwoPointLoss As Double
    Public DbPerKmLoss As Double
    Public EventType As String

    Public Label_Pass As String
    Public Label_Distance As String
    Public Label_Splice As String
    Public Label_TwoPoint As String
    Public Label_DbPerKm As String
    Public Label_Type As String

    Public Pass As Boolean
    Public Pass_Splice As Boolean
    Public Pass_DbPerKm As Boolean
    Public Pass_TwoPoint As Boolean
    Public Pass_ORL As Boolean

    Public Index As Integer

End Class

Public Class TraceFile

    Public FilePath As String
    Public FileString As String
    Public IOR As String
    Public Range As String
    Public ScanMode As String
    Public dBPerKmSpace As String
    Public PulseWidth As String
    Public Wavelength As String
    Public dBOffset As String
    Public BackScatter As String
    Public CurrentAverage As String
    Public AverageMode As String
    Public DateTime As String
    Public TimeStamp As Date
    Public Resolution As String

    Public Node As TreeNode
    Public ScopeImageStream As New IO.MemoryStream
    ''' <summary>
    ''' An untyped Collection, but CopyFrom reads every item of EventTable and LinkTable as
    ''' EventTableEntry, so an item of another type there throws InvalidCastException.
    ''' </summary>
    Public EventTable As New Collection
    Public LinkTable As New Collection
    Public ASeries As Boolean

    Public ZeroOffset As Integer
    Public UserOffset As Double

    Public LossThresh As UInt16
    Public ReflThresh As UInt16
    Public EOFThresh As UInt16
    Public ORLThresh As UInt16
    Public LinkThresh As UInt16

    Public ORLThreshValid As Boolean
    Public LinkThreshValid As Boolean

    ''' <summary>
    ''' Sets the settings strings to Nothing and the thresholds and flags to zero or False;
    ''' FileString, TimeStamp, Resolution, UserOffset, ScopeImageStream and both tables keep their
    ''' values.
    ''' </summary>
    Public Sub Clear()
        FilePath = Nothing
        IOR = Nothing
        Range = Nothing
        ScanMode = Nothing
        dBPerKmSpace = Nothing
        PulseWidth = Nothing
        Wavelength = Nothing
        dBOffset = Nothing
        BackScatter = Nothing
        CurrentAverage = Nothing
        AverageMode = Nothing
        DateTime = Nothing
        Node = Nothing
        ASeries = False
        ZeroOffset = 0
        LossThresh = 0
        ReflThresh = 0
        EOFThresh = 0
        ORLThresh = 0

        LinkThresh = 0
        ORLThreshValid = False
        LinkThreshValid = False
    End Sub

    Public Sub New()
        Clear()
    End Sub

    Public Shared Operator =(Trace1 As TraceFile, Trace2 As TraceFile) As Boolean
        ' And evaluates both operands, which is harmless here because only Is Nothing tests run
        ' before any member is read.
        If Trace1 Is Nothing And Trace2 Is Nothing Then
            Return True
        ElseIf Trace1 Is Nothing And Trace2 IsNot Nothing Then
            Return False
        ElseIf Trace1 IsNot Nothing And Trace2 Is Nothing Then
            Return False
        ElseIf Trace1.FilePath Is Nothing And Trace2.FilePath Is Nothing Then
            Return True
        ElseIf Trace1.FilePath = Trace2.FilePath Then
            Return True
        End If
        Return False
    End Operator

    Public Shared Operator <>(Trace1 As TraceFile, Trace2 As TraceFile) As Boolean
        ' Or evaluates both operands; with exactly one trace Nothing this gives Not (False) =
        ' True, and with both Nothing it gives False, matching =.
        If Trace1 Is Nothing Or Trace2 Is Nothing Then
            Return Not (Trace1 Is Nothing And Trace2 Is Nothing)
        End If
        ' Uses the same string rule as =, so for any two non-Nothing traces <> returns the
        ' opposite of =.
        If Trace1.FilePath = Trace2.FilePath Then
            Return False
        Else
            Return True
        End If
    End Operator

    ''' <summary>
    ''' From must not be Nothing; FileString, TimeStamp, Resolution, UserOffset and ScopeImageStream
    ''' are not copied, and Node is shared, not duplicated.
    ''' </summary>
    Public Sub CopyFrom(From As TraceFile)
        FilePath = From.FilePath
        IOR = From.IOR
        Range = From.Range
        ScanMode = From.ScanMode
        dBPerKmSpace = From.dBPerKmSpace
        PulseWidth = From.PulseWidth
        Wavelength = From.Wavelength
        dBOffset = From.dBOffset
        BackScatter = From.BackScatter
        CurrentAverage = From.CurrentAverage
        AverageMode = From.AverageMode
        DateTime = From.DateTime
        Node = From.Node
        ASeries = From.ASeries
        ZeroOffset = From.ZeroOffset
        LossThresh = From.LossThresh
        ReflThresh = From.ReflThresh
        EOFThresh = From.EOFThresh
        ORLThresh = From.ORLThresh
        LinkThresh = From.LinkThresh
        ORLThreshValid = From.ORLThreshValid
        LinkThreshValid = From.LinkThreshValid

        ' Both tables are refilled with the same EventTableEntry objects, so editing an entry
        ' through one trace changes it in the other too.
        Me.EventTable.Clear()
        For Each ThisEvent As EventTableEntry In From.EventTable
            Me.EventTable.Add(ThisEvent)
        Next

        Me.LinkTable.Clear()
        For Each ThisLink As EventTableEntry In From.LinkTable
            Me.LinkTable.Add(ThisLink)
        Next

    End Sub

End Class
