Imports System.IO
Imports System.Text

''' <summary>
''' Parses one trace-analyzer upload held in memory. When Parse returns False, the header, events
''' and trace have still been filled in.
''' </summary>
Public Class WELSAVO_OTDR_File
	'************************************************************************************************************
	' This is an object for parsing older WelsaVo .tar files.
	' It contains only those fields relevant to Pritenor, doesn't provide fields for settings that don't apply.
	' It provides a method for generating a Telcordia .sor file object.
	' The OTDRBlock data in .tar files uses 1's for transmission errors.
	' The SYDANIA-provided code that this is based on looks for sequences of zeros to detemrine the ends of files
	' We believe this is inverted, and that sequences of 1's indicate the end of valid .tar file data.
	'************************************************************************************************************

    ' OTDR Upload Structure Templates
    '**********************************************************************************************************
    ' Block / Fields                              Size in Bytes   Offset  Description
    '----------------------------------------------------------------------------------------------------------
    ' Valid Flag                                         1          +0   Always set to $AA
    ' File Header                                       35          +1   File Header Block
    ' Range                                              2         +36   
    ' Optical Frequency in THz x 100                     2         +38   Operating frequency.
    ' Pulse Width in nanoseconds                         2         +40   
    ' Number of Averages                                 2         +42   
    ' Wavelength                                         2         +44  
    '
    ' Threshold Settings (optional)                     42         +46   Threshold Settings Block.
    '
    ' Event Configuration (optional)                   802       +Var   Event Configuration Block
    '
    ' Trace Data                                     32768       +Var   Trace Data Block
    '
    ' OTDR Trailer (optional)                           Var.       +Var OTDR Trailer Block
    '----------------------------------------------------------------------------------------------------------

    Private Class RangeGeometry
        Public Sub New(ByVal resolution As Double, ByVal points As Integer, ByVal span As Double)
            ResolutionMetersPerPoint = resolution
            AccumSize = points
            SpanInMeters = span
        End Sub

        ' Meters per internal sample in file units
        Public ResolutionMetersPerPoint As Double

        ' Valid point count in the raw trace data
        Public AccumSize As Integer

        ' Physical span represented by this range/resolution setting
        Public SpanInMeters As Double
    End Class

    ''' <summary>
    ''' One slot of the event block. It is 40 bytes on disk: index 4, type 2, label 16, fail reason
    ''' 2, loss 4, two-point loss 2, dB/km 2, distance 4 and reflectance 4.
    ''' </summary>
    Public Class WELSAVOEvent
        ' These are updated in ParseEvents() with values from 
        ' in the OTDR Event configuration block.
        Public Index As UInt32
        Public Type As UInt16
        Public TypeLabel As String
        Public FailReason As UInt16 ' Reason for failure.  0 = passed
        Public LossInDB As Double
        Public TwoPointLossX1000 As Int16
        Public DbPerKmX1000 As Int16
        Public DistanceInKm As Double
        Public ReflectanceX1000 As Int32
    End Class

    ' OTDR File constants
    Public Const UploadSizeInBytes As Integer = 42240
    Public Const AccumulatorSize As Integer = 16384
    Public Const DefaultIOR As Double = 1.468

    ' Offsets into the file
    Private Const OffsetValidFlag As Integer = 0
    Private Const OffsetName As Integer = 1
    Private Const OffsetParams As Integer = 36
    Private Const OffsetFrequency As Integer = 38
    Private Const OffsetWavelength As Integer = 44

    ' Legacy SoC files contain an optional trailer with enhanced info.

    Private Const MagicThresholds As UInt16 = &HABDC    ' 43996
    Private Const MagicEvents As UInt16 = &HABDD        ' 43997

    Private Const MagicTrailerIOR As UInt16 = &HF001
    Private Const MagicTrailerGeometry As UInt16 = &HF002

    ' Magic Numbers in every file o' doom
	' First byte is ValidFileFlag, then the header, then parameters, etc.
    Private Const ValidFileFlag As Byte = &HAA
    ''' <summary>
    ''' The event block always holds 20 slots. BuildDataPoints also uses this value as the 20-byte
    ''' size of the data-points header.
    ''' </summary>
    Private Const MaxEvents As Integer = &H14

    ' Based on lookup table in SYDANIA rev B firmware, common SoC IOR value
    Public Const IORReferenceConstant As Double = 1.4989999532699585
    Private Const PriteNorSpacingDivisor As Double = 333564.0
    Private Const PriteNorRangeConstant As Double = 0.029979245737195015
    Private Const SYDANIAReferenceX1000 As Integer = 40000
    Private Const PropagationTimePerMeter As Double = 66.71282196044922

    ' Event type codes
    Public Const EventTypeReflection As UInt16 = 0
    Public Const EventTypeLoss As UInt16 = 1
    Public Const EventTypeGain As UInt16 = 2
    Public Const EventTypeEnd As UInt16 = 3
    Public Const EventTypeLink As UInt16 = 4
    Public Const EventTypeReceive As UInt16 = 5
    Public Const EventTypeLaunch As UInt16 = 6
    Public Const EventTypeMacrobend As UInt16 = 7
    Public Const EventTypeSaturated As UInt16 = 8

    Private Shared ReadOnly StandardWavelengths() As Integer = {850, 1300, 1310, 1490, 1550, 1625, 1650}

    ' Public properties
    Public Name As String = "" ' Name of the file.
    Public GUID As UInt32 ' Unique identifier for this file.
    Public ProjectGUID As UInt32 ' Unique identifier for project associated with this file, doesn't appear to be SYDANIA
    Public TimeStamp As DateTime ' Creation timestamp
    Public Range As UInt16 ' Range in kilometers.
    Public FrequencyInTHz As Double ' Operating frequency.
    Public PulseWidthInNanoseconds As UInt16 ' Pulse width.
    Public AveragesSetting As UInt16
    Public WavelengthInNanometers As Double ' In practice, this is 850, 1300, 1310, or 1550.  
    ' In prior firmware, this is non-zero only if the unit is NOT tunable.
    ' fixed unit will have a nominal frequency only
    Public IsTunableUnit As Boolean ' Tunable was written with legacy FiFi units, at single fixed wavelengths.
    Public HasThresholds As Boolean
    Public ThresholdSpliceLoss As Double
    Public ThresholdConnectorLoss As Double
    Public ThresholdReflectance As Double
    Public ThresholdAttenuation As Double
    Public ThresholdLinkLength As Double
    Public ThresholdLinkLoss As Double ' Some documentation refers to this as EOF.  It's at the end of the
    ' fiber link, just a loss number, it's NOT an external pass/fail threshold setting.
    Public ThresholdLinkAttenuation As Double
    Public ThresholdSystemORL As Double
    Public HasEvents As Boolean
    Public Events As List(Of WELSAVOEvent) = New List(Of WELSAVOEvent)
    Public TraceData() As UInt16
    Public NumDataPoints As Integer
    Public ResolutionMetersPerPoint As Double ' Modern firmware uses a linear set of parameters to 
    ' map distance to index.
    Public HighRes As Boolean ' True for fifo
    Public HasTrailer As Boolean ' False if the trailer blocks are not present.
    Public IOR As Double = DefaultIOR ' Some SoC files contain the actual IOR in a trailer block
    Public TrailerVersion As Integer = 0 ' Trailer block format.
    '
    ' Parsing variables
    Dim Data() As Byte
    ''' <summary>
    ''' Read cursor shared by all Read helpers. Each parse step continues from where the previous
    ''' one stopped, except ParseHeader and ParseParameters, which seek to fixed offsets.
    ''' </summary>
    Dim Index As Integer

    ' Constructor: setup TraceData
    Public Sub New()
        ' Sized to the full 16384-sample accumulator. ParseTraceData always fills every slot, and
        ' NumDataPoints later says how many are valid.
        ReDim Preserve TraceData(AccumulatorSize - 1)
    End Sub

    ' Byte-level deserialization.
    Public Shared Function LooksLikeOTDRFile(ByRef fileData() As Byte) As Boolean
        If fileData Is Nothing Then
            Return False
        End If

        ' The minimum size covers every fixed read. The longest layout before the trailer ends at
        ' 1 + 35 + 10 + 42 + 802 + 32768 = 33658 bytes, below 42240, so only the trailer needs its
        ' own bounds checks.
        If fileData.Length < WELSAVO_OTDR_File.UploadSizeInBytes Then
            Return False
        End If

        If fileData(0) <> WELSAVO_OTDR_File.ValidFileFlag Then
            Return False
        End If

        Return True
    End Function

	' Assumes the whole file is passed in.
    Public Function Parse(ByRef fileData() As Byte) As Boolean
        If Not WELSAVO_OTDR_File.LooksLikeOTDRFile(fileData) Then
            Return False
        End If

        ' Arrays are reference types, so this keeps the caller's array rather than a copy.
        Data = fileData

		' Accessing the entire file
		' Parsing order now matters
		' Treating the file as meaningless garbage, not strings
        ParseHeader()
        ParseParameters()
        ' Thresholds, events, trace data and trailer have no fixed offsets. Each starts where the
        ' previous step left Index, and an absent optional block rewinds its magic so the next
        ' block starts at the same place.
        ParseThresholds()
        ParseEvents()
        ParseTraceData()
        ParseTrailer()
        ' Fails when neither the trailer nor the range table gives a resolution, or when no valid
        ' samples are found.
        If Not ApplyAcquisitionGeometry() Then
            Return False
        End If

        Return True
    End Function

	' Begin options for the TarParamData datatype.

    Private Sub ParseHeader()
        ' Name 17 + GUID 4 + ProjectGUID 4 + five 16-bit date fields 10 = 35 bytes, ending exactly
        ' at OffsetParams.
        Index = 1
        Name = ReadFixedWidthString(17)
        GUID = ReadU32()
        ProjectGUID = ReadU32() ' Not applicable to SYDANIA devices.  Care about this for legacy files, it's not clear to me where this comes from.
        ' The year is stored as an offset from 2000, so earlier years cannot be represented.
        Dim year As Integer = ReadU16() + 2000
        Dim month As UInt16 = ReadU16()
        Dim day As UInt16 = ReadU16()
        Dim hours As UInt16 = ReadU16()
        Dim mins As UInt16 = ReadU16()
        ' Any out-of-range field makes the DateTime constructor throw. The time of parsing is used
        ' instead, so a bad stamp cannot be told apart from a real one.
        Try
            TimeStamp = New DateTime(year, month, day, hours, mins, 0)
        Catch ex As Exception
            TimeStamp = Now() ' Fall back to setting it to current time.
        End Try
    End Sub

	' This is literally the data structure according to the original SYDANIA code
	' Most of it is meaningless, pun intended.
    Private Sub ParseParameters()
		' Offset 36 based on byte alignment of the original SYDANIA code
        Index = OffsetParams
        ' Range is followed by frequency in hundredths of a THz (19341 → 193.41), pulse width,
        ' averages and the wavelength field.
        Range = ReadU16()
        'BEWARE HERE!!!! -- old units have an opitcal frequency of -0 -- error checking!!
        FrequencyInTHz = ReadU16() / 100.0F
        PulseWidthInNanoseconds = ReadU16()

        AveragesSetting = ReadU16() ' Legacy units use this as a number of averages
		' New units (IP60, SC) use a scale factor number to represent number of averages.
		' Keeping it to maintain the object.
        Dim wave As UInt16 = ReadU16()
        ' A tunable unit repeats the raw frequency in the wavelength field, so equality marks it.
        ' A zero frequency with a zero wavelength also counts as tunable and ends with wavelength
        ' 0.
        IsTunableUnit = (wave = CUShort(FrequencyInTHz * 100))
        If IsTunableUnit Then
            If FrequencyInTHz > 0 Then
                ' Wavelength in nm from c / f: 299792.46875 / 193.41 ≈ 1550.04.
                WavelengthInNanometers = 299792.46875 / FrequencyInTHz
            Else
                WavelengthInNanometers = 0
            End If
        Else
            WavelengthInNanometers = wave
        End If
    End Sub

    Private Sub ParseThresholds()
        Dim magic As UInt16 = ReadU16()
        HasThresholds = (magic = WELSAVO_OTDR_File.MagicThresholds)
        If Not HasThresholds Then
            ' Rewind the two bytes just read so the next block sees them as its own magic.
            Index -= 2
            Return
        End If

        ' The eight enable bytes are read only to move Index past them to the eight 32-bit values.
        ' The block is 2 + 8 + 32 = 42 bytes.
        Dim thresholdEnabled(7) As Boolean
        Dim i As Integer

        For i = 0 To 7
            thresholdEnabled(i) = (ReadU8() <> 0)
        Next

        ' Stored as signed thousandths: 350 → 0.35.
        ThresholdSpliceLoss = ReadI32() / 1000F
        ThresholdConnectorLoss = ReadI32() / 1000F
        ThresholdReflectance = ReadI32() / 1000F
        ThresholdAttenuation = ReadI32() / 1000F
        ThresholdLinkLength = ReadI32() / 1000F
        ThresholdLinkLoss = ReadI32() / 1000F
        ThresholdLinkAttenuation = ReadI32() / 1000F
        ThresholdSystemORL = ReadI32() / 1000F

    End Sub

    Private Sub ParseEvents()
        Events.Clear()
        Dim magic As UInt16 = ReadU16()
        HasEvents = (magic = WELSAVO_OTDR_File.MagicEvents)
        If Not HasEvents Then
            Index -= 2
            Return
        End If

        ' All 20 slots are always consumed (20 × 40 + 2 = 802 bytes) so the trace data that
        ' follows stays aligned. A slot with an empty label is skipped, and reading continues past
        ' it.
        For i As Integer = 0 To 19
            Dim evt As WELSAVOEvent = New WELSAVOEvent()

            evt.Index = ReadU32()
            evt.Type = ReadU16()
            evt.TypeLabel = ReadFixedWidthString(16)
            evt.FailReason = ReadU16()
            evt.LossInDB = ReadI32() / 1000F
            evt.TwoPointLossX1000 = ReadI16()
            evt.DbPerKmX1000 = ReadI16()
            ' Thousandths of a kilometre: 12345 → 12.345 km.
            evt.DistanceInKm = ReadI32() / 1000F
            evt.ReflectanceX1000 = ReadI32()
            If evt.TypeLabel.Length > 0 Then
                Events.Add(evt)
            End If

        Next

    End Sub

    Private Sub ParseTraceData()
        ' 16384 big-endian samples, 32768 bytes, starting right after the last optional block that
        ' was present.
        For i As Integer = 0 To WELSAVO_OTDR_File.AccumulatorSize - 1
            TraceData(i) = ReadU16()
        Next
    End Sub

	' Make sure the SoC configuration block is present.
	' If it's not, then there is nothing to parse.
    Private Sub ParseTrailer()
        ' Reset first so values from an earlier Parse on the same object never survive when the
        ' trailer is missing or short.
        HasTrailer = False
        TrailerVersion = 0
        IOR = DefaultIOR
        NumDataPoints = 0
        ResolutionMetersPerPoint = 0

        If Index + 2 > Data.Length Then
            Return
        End If

        Dim magic As UInt16 = ReadU16()
        ' Version 1 carries only the IOR, and version 2 adds sample count and resolution. Any
        ' other value means no trailer, and the defaults stay.
        If magic = WELSAVO_OTDR_File.MagicTrailerIOR Then
            TrailerVersion = 1
        ElseIf magic = WELSAVO_OTDR_File.MagicTrailerGeometry Then
            TrailerVersion = 2
        Else
            Return
        End If

        If Index + 2 > Data.Length Then
            Return
        End If
        HasTrailer = True
        ' IOR in thousandths: 1468 → 1.468. Zero keeps the default.
        Dim f As Double = ReadU16() / 1000.0
        If f > 0 Then
            IOR = f
        End If

        If TrailerVersion < 2 Then
            Return
        End If

        If Index + 6 > Data.Length Then
            Return
        End If

        Dim sampleCount As UInt32 = ReadU32()
        If sampleCount > 0 Then
            ' A count above the accumulator size is ignored and left at 0, so
            ' ApplyAcquisitionGeometry detects the count instead.
            If sampleCount <= WELSAVO_OTDR_File.AccumulatorSize Then
                NumDataPoints = CInt(sampleCount)
            End If
        End If

        ' Thousandths of a metre: 500 → 0.5 m per point.
        Dim resolution As Double = ReadU16() / 1000.0
        If resolution > 0 Then
            ResolutionMetersPerPoint = resolution
        End If
    End Sub

    ' Decide if the acquisition's raw sample geometry is complete enough for export.
    ' To be used as a main control statement.
    Private Function ApplyAcquisitionGeometry() As Boolean
        ' Trailer values win when both are present. The range table is then not consulted, so an
        ' unlisted Range does not fail the parse.
        If (NumDataPoints > 0) And (ResolutionMetersPerPoint > 0) Then
            Return True
        End If

        ' Otherwise an unlisted Range fails the parse, even if the trailer supplied one of the two
        ' values.
        Dim geometry As RangeGeometry = GetRangeGeometry()
        If geometry Is Nothing Then
            Return False
        End If

        If ResolutionMetersPerPoint <= 0 Then
            ResolutionMetersPerPoint = geometry.ResolutionMetersPerPoint
        End If

        If NumDataPoints <= 0 Then
            ' The detected count is capped by the table's point count for this range.
            NumDataPoints = DetectValidPointCount()
            If NumDataPoints > geometry.AccumSize Then
                NumDataPoints = geometry.AccumSize
            End If
        End If

        ' The high-resolution table entries (32304, 64464) exceed the 16384 samples actually
        ' stored, so the final cap is needed.
        If NumDataPoints > WELSAVO_OTDR_File.AccumulatorSize Then
            NumDataPoints = WELSAVO_OTDR_File.AccumulatorSize
        End If

        Return NumDataPoints > 0
    End Function

    ' Many SoC configurations use sequences of 1s to indicate the end of a trace.
    ' Left algorithm independent, logic may change.
    Private Function DetectValidPointCount() As Integer
        ' Walks back from the last sample and returns the count up to the last place where two
        ' neighbouring samples are both above 1, treating 0 and 1 as filler. With samples 0-999
        ' real and the rest 1, the result is 1000. It never returns 1 and returns 0 when no such
        ' pair exists.
        For i As Integer = WELSAVO_OTDR_File.AccumulatorSize - 1 To 1 Step -1
            If (TraceData(i) > 1) And (TraceData(i - 1) > 1) Then
                Return i + 1
            End If
        Next

        Return 0
    End Function

    ' This maps range to size.
	'
	' First value is resolution (meters per sample).
	' Second value is the number of samples in this resolution.
	' Third value is total length (span) in meters of the fiber that the measurement represents.
    Private Function GetRangeGeometry() As WELSAVO_OTDR_File.RangeGeometry
        ' Ranges 250 and 500 are metres and the rest are kilometres, matching the span column (4 →
        ' 4000 m).
        Select Case (Range)
            Case 250
                Return New RangeGeometry(0.125, 5472, 250)
            Case 500
                Return New RangeGeometry(0.125, 7488, 500)
            Case 1
                Return New RangeGeometry(0.125, 11520, 1000)
            Case 2
                Return New RangeGeometry(0.5, 4872, 2000)
            Case 4
                Return New RangeGeometry(0.5, 8880, 4000)
            Case 8
                ' HighRes is not read from the file. It must be set before Parse for the finer 8
                ' and 16 km tables to be used.
                If HighRes Then
                    Return New RangeGeometry(0.25, 32304, 8000)
                End If
                Return New RangeGeometry(1, 8076, 8000)
            Case 16
                If HighRes Then
                    Return New RangeGeometry(0.25, 64464, 16000)
                End If
                Return New RangeGeometry(1, 16116, 16000)
            Case 32
                Return New RangeGeometry(12, 2675, 32000)
            Case 64
                Return New RangeGeometry(12, 5334, 64000)
            Case 128
                Return New RangeGeometry(16, 8000, 128000)
            Case 256
                Return New RangeGeometry(32, 8000, 256000)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function MetersPerPoint() As Double
        If IOR <= 0 Then
            Return 0
        End If

        ' Rescales the resolution from the reference IOR to the actual one: 0.5 × 1.499 / 1.468 ≈
        ' 0.5106 m. A non-positive IOR gives 0, so span and event times become 0 instead of
        ' dividing by zero.
        Return ResolutionMetersPerPoint * (IORReferenceConstant / IOR)
    End Function

    Public Function AcquiredSpanInMeters() As Double
        Return NumDataPoints * MetersPerPoint()
    End Function

    Private Function ReadU8() As Byte
        Dim ret As Byte = Data(Index)
        Index += 1
        Return ret
    End Function

    Private Function ReadU16() As UInt16
        ' All multi-byte fields in the upload are big-endian.
        Dim ret As UInt16 = Data(Index)
        ret <<= 8
        ret = ret Or Data(Index + 1)
        Index += 2
        Return ret
    End Function

    Private Function ReadU32() As UInt32
        Dim ret As UInt32 = Data(Index)
        ret <<= 8
        ret = ret Or Data(Index + 1)
        ret <<= 8
        ret = ret Or Data(Index + 2)
        ret <<= 8
        ret = ret Or Data(Index + 3)
        Index += 4
        Return ret
    End Function

    Private Function ReadI16() As Int16
        ' Reinterprets the 16 bits as two's complement, so 0xFFFF → -1. GetBytes and ToInt16 use
        ' the same byte order, so the round trip does not depend on it.
        Return BitConverter.ToInt16(BitConverter.GetBytes(ReadU16()), 0)
    End Function

    Private Function ReadI32() As Int32
        Return BitConverter.ToInt32(BitConverter.GetBytes(ReadU32()), 0)
    End Function

    ''' <summary>
    ''' Stops at the first NUL but always advances the full width to keep the next field aligned.
    ''' The result is trimmed and may be empty.
    ''' </summary>
    Private Function ReadFixedWidthString(ByVal width As Integer) As String
        Dim buffer(width - 1) As Byte
        Dim i As Integer
        Dim length As Integer = width

        For i = 0 To width - 1
            buffer(i) = Data(Index + i)
            If buffer(i) = 0 Then
                length = i
                Exit For
            End If
        Next
        Index += width
        Return Encoding.ASCII.GetString(buffer, 0, length).Trim()

    End Function

    '' TELCORDIA GENERATION
    Public Function ToTelcordiaFile(ByVal savePath As String) As Telcordia_SR4731_File
        Dim sor As Telcordia_SR4731_File = New Telcordia_SR4731_File(savePath)
        ' This object has a few special cases, different from the generic file object.
        sor.Data = New Byte(-1) {}
        sor.MapBlock.Data = New Byte(-1) {}

		' Use the newest version
        sor.MapBlock.RevisionNumber = 200

        BuildGeneralParams(sor)
        BuildSupplierParams(sor)
        BuildFixedParams(sor)
        BuildKeyEvents(sor)
        BuildDataPoints(sor)
        ' Save always writes the TTI block, and its date replaces the UTC stamp when loaded.
        With sor.CustomBlock
            .Year = TimeStamp.Year : .Month = TimeStamp.Month : .Day = TimeStamp.Day : .Hour = TimeStamp.Hour : .Minute = TimeStamp.Minute
        End With

        Return sor
    End Function

    Public Sub SaveAsTelcordiaFile(ByVal savePath As String)
        Dim sor As Telcordia_SR4731_File = ToTelcordiaFile(savePath)
        sor.Save()

    End Sub

    Private Sub BuildGeneralParams(ByRef sor As Telcordia_SR4731_File)
        With sor.GeneralParamsBlock
            .RevisionNumber = 200 ' WELSAVO does not use the SC130 parameter release numbers
										' which are the originals
            .LanguageCode = "EN"
            .CurrentDataFlag = "BC"
            ' Snaps to the nearest standard value: 1550.04 → 1550.
            .NominalWavelength = NearestStandardWavelength(WavelengthInNanometers)
            .FiberType = &H28C ' SMF
            .CableID = ""

            .FiberID = Name
            .OriginatingLocation = ""
            .TerminatingLocation = ""
            .CableCode = ""

            .UserOffset = 0
            .UserOffsetDistance = 0

            .Operator_ = ""
            .Comment = ""
        End With
    End Sub

    Private Sub BuildSupplierParams(ByRef sor As Telcordia_SR4731_File)
        With sor.SupplierParamsBlock
            .RevisionNumber = 200
            ' The program reads the event layout that KeyEventsBlock.Pack writes (and the TTI
            ' spacing and 40 dB baseline used here) only for the supplier name "TTI".
            .SupName = "TTI"
            .ModelNumber = "WELSAVO-OTDR"
            .SerialNumber = ""
        End With
    End Sub

    Private Sub BuildFixedParams(ByRef sor As Telcordia_SR4731_File)
        Dim spanInMeters As Double = Me.AcquiredSpanInMeters()

        With sor.FixedParamsBlock
            .RevisionNumber = 200
            .UTC = ToUnixSeconds(TimeStamp)
            .DistanceUnit = "mt"

            If WavelengthInNanometers > 0 Then
                ' Tenths of a nanometre: 1550.04 → 15500.
                .ActualWavelength = CShort(CInt(WavelengthInNanometers * 10))
            Else
                .ActualWavelength = 0
            End If

            .AcquisitionOffset = 0
            .AcquisitionOffsetDistance = 0
            .TotalPulseWidths = 1
            ReDim Preserve .PulseWidths(0)
            ReDim Preserve .DataSpacings(0)
            ReDim Preserve .NumDataPoints(0)
            .PulseWidths(0) = CShort(PulseWidthInNanoseconds)
            ' Uses the raw resolution without the IOR correction, scaled by 333564: 0.5 m →
            ' 166782.
            .DataSpacings(0) = CInt(ResolutionMetersPerPoint * PriteNorSpacingDivisor)
            .NumDataPoints(0) = NumDataPoints
            .PulseWidth = .PulseWidths(0)
            .DataSpacing = .DataSpacings(0)
            ' Group index in hundred-thousandths: 1.468 → 146800.
            .GroupIndex = CInt(IOR * 100000.0)
            .BackscatterCoefficient = 0
            .NumAverages = ToPriteNorAverageSetting(AveragesSetting)
            .AverageTime = 0
            ' Uses the raw resolution with the reference IOR, while AcquisitionRangeDistance uses
            ' the IOR-corrected span. For example, 8000 points at 1 m give 8000 × 1.499 / 0.02998
            ' ≈ 400010.
            .AcquisitionRange = CInt(((CDbl(NumDataPoints) * ResolutionMetersPerPoint) * IORReferenceConstant) / PriteNorRangeConstant)
            .AcquisitionRangeDistance = CInt(spanInMeters)
            .FrontPanelOffset = 0
            .NoiseFloorLevel = 0
            .NoiseFloorScaleFactor = 0
            .PowerOffset = 0
            If HasThresholds Then
                ' Splice loss and reflectance are written in thousandths, but link loss in
                ' hundredths. Reflectance is stored by magnitude, and negative or oversized values
                ' clamp to 0..65535.
                .LossThresh = WELSAVO_OTDR_File.ClampToUInt16(ThresholdSpliceLoss * 1000.0)
                .ReflThresh = WELSAVO_OTDR_File.ClampToUInt16(System.Math.Abs(ThresholdReflectance) * 1000.0)
                .EOFThresh = WELSAVO_OTDR_File.ClampToUInt16(ThresholdLinkLoss * 100.0)
            Else
                .LossThresh = 0
                .ReflThresh = 0
                .EOFThresh = 0
            End If

            .TraceType = "ST"
            .WindowCoord1 = 0
            .WindowCoord2 = 0
            .WindowCoord3 = 0
            .WindowCoord4 = 0
        End With
    End Sub

    Private Function OrderedEvents() As List(Of WELSAVOEvent)
        ' Sorts a copy so Events keeps file order.
        Dim sorted As List(Of WELSAVOEvent) = New List(Of WELSAVOEvent)(Events)
        sorted.Sort(Function(a, b)
                        If a.Index <> b.Index Then
                            Return a.Index.CompareTo(b.Index)
                        End If

                        ' At equal index a link event sorts after the others. List.Sort is not
                        ' stable, so other ties have no guaranteed order.
                        Dim aIsLink As Integer = If(a.Type = WELSAVO_OTDR_File.EventTypeLink, 1, 0)
                        Dim bIsLink As Integer = If(b.Type = WELSAVO_OTDR_File.EventTypeLink, 1, 0)
                        Return aIsLink.CompareTo(bIsLink)
                    End Function)
        Return sorted
    End Function

    Private Sub BuildKeyEvents(ByRef sor As Telcordia_SR4731_File)
        Dim exportedEvents As List(Of WELSAVOEvent) = OrderedEvents()
        Dim metersPerPointNow As Double = IOR * PropagationTimePerMeter
        Dim previousPropagationTime As Integer = -1
        Dim linkLossDb As Double = 0
        sor.KeyEventsBlock.RevisionNumber = 200
        sor.KeyEventsBlock.NumberOfEvents = CShort(exportedEvents.Count)
        ' With no events this sizes the array to zero elements.
        ReDim Preserve sor.KeyEventsBlock.Events(exportedEvents.Count - 1)

        For i As Integer = 0 To exportedEvents.Count - 1
            Dim evt As WELSAVOEvent = exportedEvents.Item(i)
            Dim telcordiaEvent As Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent = New Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent()
            telcordiaEvent.EventNumber = CShort(i + 1)
            ' Propagation time comes from the sample index, the IOR-corrected spacing, and IOR
            ' times the per-metre constant.
            Dim propagationTime As Integer = CInt(evt.Index * MetersPerPoint() * metersPerPointNow)

            ' Times must rise strictly, so an equal or earlier value is bumped to one past the
            ' previous one (500, 500 → 500, 501). This depends on the sorted order, so the sort
            ' must run first.
            If propagationTime <= previousPropagationTime Then
                propagationTime = previousPropagationTime + 1
            End If

            previousPropagationTime = propagationTime
            telcordiaEvent.EventPropagationTime = propagationTime
            telcordiaEvent.DataPointIndex = evt.Index
            telcordiaEvent.DistanceInKmX1000 = CInt(evt.DistanceInKm * 1000.0)
            telcordiaEvent.TwoPointLoss = evt.TwoPointLossX1000
            telcordiaEvent.dBPerKm = evt.DbPerKmX1000
            telcordiaEvent.PassFail = If(evt.FailReason = 0, "P"c, "F"c)
            ' Thousandths of a dB, clamped to the Int16 range: 0.35 → 350.
            telcordiaEvent.EventLoss = WELSAVO_OTDR_File.ClampToInt16(evt.LossInDB * 1000.0)
            telcordiaEvent.EventReflectance = evt.ReflectanceX1000
            SetEventCode(telcordiaEvent, evt)
            telcordiaEvent.LossMeasurementTechnique(0) = "L"c
            telcordiaEvent.LossMeasurementTechnique(1) = "S"c
            telcordiaEvent.AttenuationCoefficientLeadInFiber = 0

            For j As Integer = 0 To 4
                telcordiaEvent.MarkerLocations(j) = 0
            Next

            ' The last link event in sorted order sets the block's link loss. Without one it stays
            ' 0.
            If evt.Type = WELSAVO_OTDR_File.EventTypeLink Then
                linkLossDb = evt.LossInDB
            End If

            sor.KeyEventsBlock.Events(i) = telcordiaEvent
        Next

        sor.KeyEventsBlock.LinkLoss = CInt(linkLossDb * 1000.0)
        sor.KeyEventsBlock.LinkLossMarkerPositions(0) = 0
        sor.KeyEventsBlock.LinkLossMarkerPositions(1) = 0
        sor.KeyEventsBlock.OpticalReturnLoss = 0
        sor.KeyEventsBlock.OpticalReturnLossMarkerPositions(0) = 0
        sor.KeyEventsBlock.OpticalReturnLossMarkerPositions(1) = 0
    End Sub

    Private Sub SetEventCode(ByRef dst As Telcordia_SR4731_File.TelcordiaKeyEventsBlock.TelcordiaKeyEvent, ByRef src As WELSAVOEvent)
        ' A non-zero reflectance also counts as reflective, but only for types that reach Case
        ' Else. Loss, gain and link events are always coded non-reflective.
        Dim isReflectionEvent As Boolean = ((src.Type = WELSAVO_OTDR_File.EventTypeReflection) Or (src.ReflectanceX1000 <> 0))

        Select Case src.Type
            Case WELSAVO_OTDR_File.EventTypeMacrobend
                dst.EventCode(0) = "3"c
            Case WELSAVO_OTDR_File.EventTypeSaturated
                dst.EventCode(0) = "2"c
            Case WELSAVO_OTDR_File.EventTypeLoss, WELSAVO_OTDR_File.EventTypeGain, WELSAVO_OTDR_File.EventTypeLink
                dst.EventCode(0) = "0"c
            Case Else
                dst.EventCode(0) = If(isReflectionEvent, "1"c, "0"c)
        End Select

        ' Second character marks end, link, receive or launch. Every other type, including unknown
        ' codes, is written as S.
        Select Case src.Type
            Case WELSAVO_OTDR_File.EventTypeEnd
                dst.EventCode(1) = "E"c
            Case WELSAVO_OTDR_File.EventTypeLink
                dst.EventCode(1) = "L"c
            Case WELSAVO_OTDR_File.EventTypeReceive
                dst.EventCode(1) = "R"c
            Case WELSAVO_OTDR_File.EventTypeLaunch
                dst.EventCode(1) = "A"c
            Case Else
                dst.EventCode(1) = "S"c
        End Select

        dst.EventCode(2) = "9"c
        dst.EventCode(3) = "9"c
        dst.EventCode(4) = "9"c
        dst.EventCode(5) = "9"c
    End Sub

    Private Sub BuildDataPoints(ByRef sor As Telcordia_SR4731_File)
        Dim exportedPointCount As Integer = NumDataPoints

        ' This is not an event count: 20 bytes hold the block header written next (the name with
        ' its terminator, then 4 + 2 + 4 + 2 bytes of count and scale fields), followed by two
        ' bytes per sample.
        Dim dataSize As Integer = MaxEvents + exportedPointCount * 2

        Dim offset As Integer = 0
        Dim buffer(dataSize - 1) As Byte
        Telcordia_SR4731_File.Pack_WriteString("DataPts", buffer, offset)
        WriteInt32(buffer, offset, exportedPointCount)
        WriteInt16(buffer, offset, 1)
        WriteInt32(buffer, offset, exportedPointCount)
        ' Scale factor 1000 for the single trace.
        WriteInt16(buffer, offset, &H3E8)

        For i As Integer = 0 To exportedPointCount - 1
            ' Raw samples are inverted against 40000 and clamped to 0..65535: raw 12000 → 28000,
            ' and any raw value above 40000 → 0.
            Dim sample As Integer = SYDANIAReferenceX1000 - CInt(Me.TraceData(i))

            If sample < 0 Then
                sample = 0
            End If

            If sample > 65535 Then
                sample = 65535
            End If

            ' Output is little-endian, unlike the big-endian upload.
            buffer(offset) = CByte(sample And &HFF)
            buffer(offset + 1) = CByte((sample >> 8) And &HFF)

            offset += 2
        Next

        sor.DataPointsBlock.RevisionNumber = 200
        sor.DataPointsBlock.Data = buffer
    End Sub

    Private Shared Function NearestStandardWavelength(ByVal wavelength As Double) As Short
        If wavelength <= 0 Then
            Return 0
        End If

        Dim bestWavelength As Integer = WELSAVO_OTDR_File.StandardWavelengths(0)
        Dim bestDelta As Double = Math.Abs(wavelength - CDbl(bestWavelength))

        For Each candidate As Integer In WELSAVO_OTDR_File.StandardWavelengths
            Dim delta As Double = Math.Abs(wavelength - CDbl(candidate))

            ' The strict comparison keeps the earlier entry on a tie: 1305 → 1300.
            If delta < bestDelta Then
                bestDelta = delta
                bestWavelength = candidate
            End If
        Next

        Return CShort(bestWavelength)
    End Function

    Private Shared Function ToPriteNorAverageSetting(ByVal setting As UInt16) As Integer
        ' Known codes map to fixed counts, and any other value is passed through unchanged.
        Select Case setting
            Case 16, 64, &HFF0
                Return 344
            Case &H1FE0
                Return 688
            Case &H3FC0
                Return 1376
            Case &H7F80
                Return 2752
            Case &HFF00
                Return 5512
            Case Else
                Return setting
        End Select
    End Function

    '' CONVENTIONS
    Private Shared Function ToUnixSeconds(ByVal value As DateTime) As Integer
        Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
        ' Stamps before 1970 give 0. The stamp carries no time zone, so instrument local time is
        ' written as if it were UTC.
        If value < unixEpoch Then
            Return 0
        End If

        Return CInt(Math.Floor((value - unixEpoch).TotalSeconds))
    End Function

    Private Shared Function ClampToUInt16(ByVal value As Double) As UInt16
        If value < 0 Then
            Return 0
        End If

        If value > UInt16.MaxValue Then
            Return UInt16.MaxValue
        End If

        ' CUShort rounds to nearest, with halves going to even.
        Return CUShort(value)
    End Function

    Private Shared Function ClampToInt16(ByVal value As Double) As Int16
        If value < Int16.MinValue Then
            Return Int16.MinValue
        End If

        If value > Int16.MaxValue Then
            Return Int16.MaxValue
        End If

        Return CShort(value)
    End Function

    '' LOW LEVEL HELPER FUNCTIONS
    Private Shared Sub WriteInt16(ByRef buffer() As Byte, ByRef offset As Integer, ByVal value As Integer)
        ' Little-endian. Offset is advanced through ByRef so consecutive writes chain.
        buffer(offset) = CByte(value And &HFF)
        buffer(offset + 1) = CByte((value >> 8) And &HFF)
        offset += 2
    End Sub

    Private Shared Sub WriteInt32(ByRef buffer() As Byte, ByRef offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And &HFF)
        buffer(offset + 1) = CByte((value >> 8) And &HFF)
        buffer(offset + 2) = CByte((value >> 16) And &HFF)
        buffer(offset + 3) = CByte((value >> 24) And &HFF)
        offset += 4
    End Sub


End Class
