' Reads a trace file made of named, length-prefixed blocks, maps it onto an OTDR_Trace_Class and
' back, and writes it out again. Load copies the whole file into Data. TelcordiaMapBlock.Parse
' then walks the directory at the start of the file and gives each known block its own byte slice,
' and each block's Parse decodes its fields with the shared little-endian Parse_ helpers.
' LoadForFileList does the same for a leading part of the file and only the general and fixed
' parameters. ConvertToInternalTraceFormat fills the trace in a fixed order, because distances and
' key events depend on the fixed parameters and on the point list built from the data points. For
' saving, ConvertFromInternalTraceFormat copies trace values back into the block objects, and Save
' has every block Pack itself, packs the Map last from their lengths, and writes the Map and the
' blocks end to end in the order the Map lists them.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' Owns one object per block kind plus the raw file bytes. The nested block classes keep their own
''' raw bytes in Data and the RevisionNumber taken from the Map, decode them in Parse and rebuild
''' them in Pack, using the Shared Parse_ and Pack_ methods of this class. A block whose Data is
''' Nothing counts as absent: its Parse returns False and MapBlock.Pack leaves it out of the
''' directory.
''' </summary>
Public Class Telcordia_SR4731_File

    ''' <summary>
    ''' Path read by Load and LoadForFileList and used as the target by Save, which overwrites that
    ''' file. ConvertFromInternalTraceFormat replaces it with the trace's own FilePath, so a
    ''' converted trace is saved to the path the trace carries.
    ''' </summary>
    Public FilePath As String

    ''' <summary>
    ''' Raw bytes of the file. After Load it is the whole file, after LoadForFileList only a leading
    ''' part, and after Save exactly what was written. MapBlock.ReadBlockData copies block slices
    ''' out of this array, so it must still hold the loaded bytes when the Map is parsed.
    ''' </summary>
    Public Data As Byte()

    ''' <summary>
    ''' Built with Me so that its Parse can read this object's Data and store each slice into the
    ''' sibling block fields below.
    ''' </summary>
    Public MapBlock As New TelcordiaMapBlock(Me)
    ''' <summary>
    ''' Every block object exists from construction whether or not the file contains that block, so
    ''' the conversions read their fields directly. Absence shows only as Data being Nothing and the
    ''' fields keeping their initial values.
    ''' </summary>
    Public GeneralParamsBlock As New TelcordiaGeneralParamsBlock
    Public SupplierParamsBlock As New TelcordiaSupplierParamsBlock
    Public FixedParamsBlock As New TelcordiaFixedParamsBlock
    ''' <summary>
    ''' Built with Me because its Parse chooses the event layout from SupplierParamsBlock.TTIFile
    ''' and derives point indexes from FixedParamsBlock.DataSpacing, so both of those blocks must be
    ''' parsed first.
    ''' </summary>
    Public KeyEventsBlock As New TelcordiaKeyEventsBlock(Me)
    ''' <summary>
    ''' Its Parse and Pack have empty bodies and Load does not call Parse, so whatever bytes the Map
    ''' gave it are written back unchanged by Save.
    ''' </summary>
    Public LinkParamsBlock As New TelcordiaLinkParamsBlock
    ''' <summary>
    ''' Pack on this block does nothing, so Save writes back the samples as they were loaded;
    ''' changes made to the trace's point list do not reach the file through Save.
    ''' </summary>
    Public DataPointsBlock As New TelcordiaDataPointsBlock
    Public CustomBlock As New TelcordiaCustomBlock
    Public Custom2Block As New TelcordiaCustom2Block
    Public Custom3Block As New TelcordiaCustom3Block
    Public Custom4Block As New TelcordiaCustom4Block
    ''' <summary>
    ''' The two scope image blocks hold raw image bytes. Their Pack turns an empty or missing image
    ''' into Data = Nothing, which drops the block from the saved file.
    ''' </summary>
    Public CustomScopeImageBlock As New TelcordiaCustomScopeImageBlock
    Public CustomScopeImageBlock2 As New TelcordiaCustomScopeImageBlock2
    ''' <summary>
    ''' ConvertFromInternalTraceFormat_LTSFile can replace this field with a new block object built
    ''' from the trace's LTS bytes.
    ''' </summary>
    Public CustomLTSBlock As New TelcordiaCustomLTSBlock

    ''' <summary>
    ''' Their conversion steps treat a Nothing BlockID as no usable block, because each of these
    ''' Parse methods sets BlockID only after its name string matched.
    ''' </summary>
    Public CustomTrendBlock As New TelcordiaCustomTrendBlock
    Public CustomTrendBlock2 As New TelcordiaCustomTrendBlock2
    Public CustomTrendBlock3 As New TelcordiaCustomTrendBlock3

    ''' <summary>
    ''' Only records the path; no file access happens until Load or LoadForFileList is called.
    ''' </summary>
    Public Sub New(ByVal Path As String)

        FilePath = Path

    End Sub

    ''' <summary>
    ''' Reads just enough of the file to list it. It scans forward in 200-byte windows for the seven
    ''' bytes spelling DataPts. On the second occurrence it reads the file again from offset 0 up to
    ''' 100 bytes past that point, then parses the Map directory, GenParams and FxdParams from that
    ''' prefix. It returns False on any exception, on a failed block parse, or when the text is
    ''' found fewer than twice before the end of the file.
    ''' </summary>
    Public Function LoadForFileList() As Boolean

        Try
            Dim file As New FileStream(FilePath, FileMode.Open, FileAccess.Read)

            ' Counts DataPts matches. It is declared As Object, so the += and the = 2 test below
            ' are resolved at run time under Option Strict Off.
            Dim MaxBlocks As Object = 0
            ' Number of windows read so far; the window currently in Data starts at file offset
            ' (BlockIndex - 1) * 200.
            Dim BlockIndex As Object = 0
            ' Data serves as the 200-byte scan window until the prefix is read at the end; each
            ' Read call overwrites its contents.
            ReDim Preserve Data(199)
            ' Offset of the byte under test inside the current window, in the range 0 to 199
            ' whenever a byte is read.
            Dim DataIndex As Integer = 0

            ' The first window always comes from offset 0.
            file.Position = BlockIndex * 200
            file.Read(Data, 0, 200)
            BlockIndex += 1

            Dim c As Byte
Label_Read_Next_Char:
            ' A window that starts at or past the end of the file read nothing and holds stale
            ' bytes, so the scan ends there without a second match.
            If (BlockIndex - 1) * 200 >= file.Length Then
                file.Close()
                Return False
            End If
            ' Walks the rest of the window looking for the first letter. Leaving by GoTo keeps c =
            ' 68 and DataIndex on that byte, while running off the end leaves DataIndex at 200.
            Do While DataIndex < 200
                c = Data(DataIndex)
                If (c = 68) Then
                    GoTo Label_Check_For_Data_Block
                End If
                DataIndex += 1
            Loop
Label_Check_For_Data_Block:
            ' Arriving here with any other byte means the window was searched to its end without a
            ' match.
            If c <> 68 Then 'D
                If DataIndex <> 200 Then
                    GoTo Label_Read_Next_Char
                Else
                    ' Loads the next 200-byte window and scans it from its first byte.
                    DataIndex = 0
                    file.Position = BlockIndex * 200
                    file.Read(Data, 0, 200)
                    BlockIndex += 1
                    GoTo Label_Read_Next_Char
                End If
            End If

            ' Each following letter check first steps to the next byte and, when that crosses the
            ' window edge, loads the next window, so the seven letters may straddle two windows.
            ' On a mismatch the scan resumes at the mismatching byte itself, so a D there is still
            ' found.
            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If
            If Data(DataIndex) <> 97 Then 'a
                GoTo Label_Read_Next_Char
            End If

            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If
            If Data(DataIndex) <> 116 Then 't
                GoTo Label_Read_Next_Char
            End If

            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If
            If Data(DataIndex) <> 97 Then 'a
                GoTo Label_Read_Next_Char
            End If

            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If
            If Data(DataIndex) <> 80 Then 'P
                GoTo Label_Read_Next_Char
            End If

            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If
            If Data(DataIndex) <> 116 Then 't
                GoTo Label_Read_Next_Char
            End If

            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If
            If Data(DataIndex) <> 115 Then 's
                GoTo Label_Read_Next_Char
            End If

            ' After the last letter DataIndex is moved one past it, loading a new window if
            ' needed, so the size below is measured from the byte after the text.
            DataIndex += 1
            If DataIndex = 200 Then
                DataIndex = 0
                file.Position = BlockIndex * 200
                file.Read(Data, 0, 200)
                BlockIndex += 1
            End If

            ' The first match is normally the DataPts name in the Map's directory and the second
            ' the DataPts block's own name string, so the prefix read below holds every block
            ' stored before the data points.
            MaxBlocks += 1
            If MaxBlocks = 2 Then
                ' When the window was read in full, file.Position equals the window start plus
                ' 200, so this is the absolute offset of the byte after the match plus 100.
                ' Example: a window at 1000 to 1199 with DataIndex 50 gives 1200 - 100 + 50 =
                ' 1150, which is offset 1050 plus 100 bytes.
                Dim dsize As Integer = file.Position - 100 + DataIndex
                file.Position = 0
                ' Data is resized to the prefix length and refilled from the start of the file,
                ' replacing the scan window.
                ReDim Preserve Data(dsize - 1)
                file.Read(Data, 0, dsize)

                file.Close()

                Dim BlockLength As Integer

                ' The file must start with the null-terminated name Map; anything else is reported
                ' as not loadable rather than raised as an error.
                If Not Parse_ReadString(Data, 0) = "Map" Then
                    Return False
                End If

                ' Offset 6 skips the three letters of Map, its terminator and the 2-byte revision,
                ' landing on the Map's 4-byte block length. The literal is passed ByRef, so the
                ' index advance made by the reader is discarded.
                BlockLength = Parse_ReadInt32(Data, 6)

                ' A negative length or one past the bytes actually read throws, and the outer
                ' Catch turns that into False.
                If BlockLength < 0 OrElse BlockLength > Data.Length Then
                    Throw New InvalidDataException("Map block length exceeds file size.")
                End If

                ' Gives the Map block exactly its own bytes; its parse reads the directory from
                ' them while slicing the other blocks from this object's Data.
                ReDim Preserve MapBlock.Data(BlockLength - 1)
                Array.Copy(Data, 0, MapBlock.Data, 0, BlockLength)

                Try
                    ' Only the general and fixed parameter blocks are sliced. If either lies
                    ' beyond the prefix, ReadBlockData throws and this returns False.
                    MapBlock.ParseForFileList()
                Catch ex As Exception
                    Return False
                End Try

                Try
                    ' Parse returns False when the block does not start with its name or when its
                    ' wavelength cannot be mapped by CheckDWDMWavelength.
                    If Not (GeneralParamsBlock.Parse) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try

                Try
                    If Not (FixedParamsBlock.Parse) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try

                ' The supplier block is not parsed on this path, so SupplierParamsBlock.TTIFile
                ' stays False for later conversions of this object.
                Return True
            Else

                ' First match only: the scan continues from the current byte to look for the
                ' second one.
                GoTo Label_Read_Next_Char

            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the whole file and decodes it. The Map comes first, since it hands out all block
    ''' slices. The six core blocks follow in a fixed order, where any failure or exception yields
    ''' False, and then the optional custom blocks, whose failures are ignored. SupParams and
    ''' FxdParams come before KeyEvents because the event layout and the computed point indexes
    ''' depend on them.
    ''' </summary>
    Public Function Load() As Boolean

        Try

            Dim file As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
            ' The array is sized to the file length so the whole file is read in one call;
            ' MapBlock.ReadBlockData later checks every block slice against this length.
            ReDim Preserve Data(file.Length - 1)
            file.Read(Data, 0, file.Length)
            file.Close()

            Dim BlockLength As Integer

            ' As in LoadForFileList, the file must open with the Map block's name.
            If Not Parse_ReadString(Data, 0) = "Map" Then
                Return False
            End If

            ' Block length of the Map, stored after its 4-byte name and 2-byte revision.
            BlockLength = Parse_ReadInt32(Data, 6)

            If BlockLength < 0 OrElse BlockLength > Data.Length Then
                Throw New InvalidDataException("Map block length exceeds file size.")
            End If

            ReDim Preserve MapBlock.Data(BlockLength - 1)
            Array.Copy(Data, 0, MapBlock.Data, 0, BlockLength)

        Catch ex As Exception
            Return False
        End Try

        Try
            ' Distributes the remaining blocks' bytes. An exception here, such as a directory
            ' length running past the file, makes Load return False.
            MapBlock.Parse()
        Catch ex As Exception
            Return False
        End Try

        Try
            If Not (GeneralParamsBlock.Parse) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            ' Sets TTIFile, which KeyEventsBlock.Parse and several conversions read.
            If Not (SupplierParamsBlock.Parse) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            If Not (FixedParamsBlock.Parse) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            ' Must run after SupplierParamsBlock and FixedParamsBlock, whose TTIFile and
            ' DataSpacing it uses.
            If Not (KeyEventsBlock.Parse) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            ' A point count that does not fit the remaining bytes makes Parse return False and so
            ' makes Load fail.
            If Not (DataPointsBlock.Parse) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        ' Each custom Parse returns False or throws when its block is missing or malformed. The
        ' empty Catch blocks and the ignored results let files without these blocks load normally,
        ' with the block fields keeping their defaults.
        Try
            CustomBlock.Parse()
        Catch
        End Try
        Try
            Custom2Block.Parse()
        Catch
        End Try
        Try
            Custom3Block.Parse()
        Catch
        End Try
        Try
            Custom4Block.Parse()
        Catch
        End Try
        Try
            CustomScopeImageBlock.Parse()
        Catch
        End Try
        Try
            CustomScopeImageBlock2.Parse()
        Catch
        End Try
        Try
            CustomLTSBlock.Parse()
        Catch
        End Try
        Try
            CustomTrendBlock.Parse()
        Catch
        End Try
        Try
            CustomTrendBlock2.Parse()
        Catch
        End Try
        Try
            CustomTrendBlock3.Parse()
        Catch
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the file from the block objects. Every block packs its own fields into Data, the
    ''' Map is packed last because its directory records those lengths, and the Map and blocks are
    ''' then written end to end in one fixed order. FileMode.Create truncates any existing file at
    ''' FilePath, so the old contents are replaced entirely.
    ''' </summary>
    Public Sub Save()

        Dim iTotalBytes As Integer = 0
        Dim iCurrentByte As Integer = 0

        ' These calls are independent of each other; each writes only its own block's Data.
        ' GenParams, SupParams, FxdParams, KeyEvents, TTI, TT2, TT3, TT4 and TREND3 always produce
        ' Data here, so those blocks are always in the saved file.
        GeneralParamsBlock.Pack()
        SupplierParamsBlock.Pack()
        FixedParamsBlock.Pack()
        KeyEventsBlock.Pack()
        LinkParamsBlock.Pack()
        DataPointsBlock.Pack()
        CustomBlock.Pack()
        Custom2Block.Pack()
        Custom3Block.Pack()
        Custom4Block.Pack()
        CustomScopeImageBlock.Pack()
        CustomScopeImageBlock2.Pack()
        CustomLTSBlock.Pack()
        CustomTrendBlock.Pack()
        CustomTrendBlock2.Pack()
        CustomTrendBlock3.Pack()

        'Get all the pointers, build up the file length
        MapBlock.Pack()
        ' The total is the Map plus every block whose Data is not Nothing, the same set that
        ' MapBlock.Pack listed.
        iTotalBytes += MapBlock.Data.Length
        If Not (GeneralParamsBlock.Data Is Nothing) Then
            iTotalBytes += GeneralParamsBlock.Data.Length
        End If
        If Not (SupplierParamsBlock.Data Is Nothing) Then
            iTotalBytes += SupplierParamsBlock.Data.Length
        End If
        If Not (FixedParamsBlock.Data Is Nothing) Then
            iTotalBytes += FixedParamsBlock.Data.Length
        End If
        If Not (KeyEventsBlock.Data Is Nothing) Then
            iTotalBytes += KeyEventsBlock.Data.Length
        End If
        If Not (LinkParamsBlock.Data Is Nothing) Then
            iTotalBytes += LinkParamsBlock.Data.Length
        End If
        If Not (DataPointsBlock.Data Is Nothing) Then
            iTotalBytes += DataPointsBlock.Data.Length
        End If
        If Not (CustomBlock.Data Is Nothing) Then
            iTotalBytes += CustomBlock.Data.Length
        End If
        If Not (Custom2Block.Data Is Nothing) Then
            iTotalBytes += Custom2Block.Data.Length
        End If
        If Not (Custom3Block.Data Is Nothing) Then
            iTotalBytes += Custom3Block.Data.Length
        End If
        If Not (Custom4Block.Data Is Nothing) Then
            iTotalBytes += Custom4Block.Data.Length
        End If
        If Not (CustomScopeImageBlock.Data Is Nothing) Then
            iTotalBytes += CustomScopeImageBlock.Data.Length
        End If
        If Not (CustomScopeImageBlock2.Data Is Nothing) Then
            iTotalBytes += CustomScopeImageBlock2.Data.Length
        End If
        If Not (CustomLTSBlock.Data Is Nothing) Then
            iTotalBytes += CustomLTSBlock.Data.Length
        End If
        If Not (CustomTrendBlock.Data Is Nothing) Then
            iTotalBytes += CustomTrendBlock.Data.Length
        End If
        If Not (CustomTrendBlock2.Data Is Nothing) Then
            iTotalBytes += CustomTrendBlock2.Data.Length
        End If
        If Not (CustomTrendBlock3.Data Is Nothing) Then
            iTotalBytes += CustomTrendBlock3.Data.Length
        End If

        'Clear the data, and reallocate
        Array.Clear(Data, 0, Data.Length)
        ' Every byte of the resized array is overwritten by the copies below, so the cleared
        ' contents never reach the file.
        ReDim Preserve Data(iTotalBytes - 1)

        'Now, add the Blocks 
        Array.Copy(MapBlock.Data, 0, Data, iCurrentByte, MapBlock.Data.Length)
        iCurrentByte += MapBlock.Data.Length
        ' The copy order must match the order in which MapBlock.Pack lists the blocks, because
        ' MapBlock.Parse finds each block by summing the directory lengths in order. Moving one
        ' block in either list without the other misplaces every block after it.
        If Not (GeneralParamsBlock.Data Is Nothing) Then
            Array.Copy(GeneralParamsBlock.Data, 0, Data, iCurrentByte, GeneralParamsBlock.Data.Length)
            iCurrentByte += GeneralParamsBlock.Data.Length
        End If
        If Not (SupplierParamsBlock.Data Is Nothing) Then
            Array.Copy(SupplierParamsBlock.Data, 0, Data, iCurrentByte, SupplierParamsBlock.Data.Length)
            iCurrentByte += SupplierParamsBlock.Data.Length
        End If
        If Not (FixedParamsBlock.Data Is Nothing) Then
            Array.Copy(FixedParamsBlock.Data, 0, Data, iCurrentByte, FixedParamsBlock.Data.Length)
            iCurrentByte += FixedParamsBlock.Data.Length
        End If
        If Not (KeyEventsBlock.Data Is Nothing) Then
            Array.Copy(KeyEventsBlock.Data, 0, Data, iCurrentByte, KeyEventsBlock.Data.Length)
            iCurrentByte += KeyEventsBlock.Data.Length
        End If
        If Not (LinkParamsBlock.Data Is Nothing) Then
            Array.Copy(LinkParamsBlock.Data, 0, Data, iCurrentByte, LinkParamsBlock.Data.Length)
            iCurrentByte += LinkParamsBlock.Data.Length
        End If
        If Not (DataPointsBlock.Data Is Nothing) Then
            Array.Copy(DataPointsBlock.Data, 0, Data, iCurrentByte, DataPointsBlock.Data.Length)
            iCurrentByte += DataPointsBlock.Data.Length
        End If
        If Not (CustomBlock.Data Is Nothing) Then
            Array.Copy(CustomBlock.Data, 0, Data, iCurrentByte, CustomBlock.Data.Length)
            iCurrentByte += CustomBlock.Data.Length
        End If
        If Not (Custom2Block.Data Is Nothing) Then
            Array.Copy(Custom2Block.Data, 0, Data, iCurrentByte, Custom2Block.Data.Length)
            iCurrentByte += Custom2Block.Data.Length
        End If
        If Not (Custom3Block.Data Is Nothing) Then
            Array.Copy(Custom3Block.Data, 0, Data, iCurrentByte, Custom3Block.Data.Length)
            iCurrentByte += Custom3Block.Data.Length
        End If
        If Not (Custom4Block.Data Is Nothing) Then
            Array.Copy(Custom4Block.Data, 0, Data, iCurrentByte, Custom4Block.Data.Length)
            iCurrentByte += Custom4Block.Data.Length
        End If
        If Not (CustomScopeImageBlock.Data Is Nothing) Then
            Array.Copy(CustomScopeImageBlock.Data, 0, Data, iCurrentByte, CustomScopeImageBlock.Data.Length)
            iCurrentByte += CustomScopeImageBlock.Data.Length
        End If
        If Not (CustomScopeImageBlock2.Data Is Nothing) Then
            Array.Copy(CustomScopeImageBlock2.Data, 0, Data, iCurrentByte, CustomScopeImageBlock2.Data.Length)
            iCurrentByte += CustomScopeImageBlock2.Data.Length
        End If
        If Not (CustomLTSBlock.Data Is Nothing) Then
            Array.Copy(CustomLTSBlock.Data, 0, Data, iCurrentByte, CustomLTSBlock.Data.Length)
            iCurrentByte += CustomLTSBlock.Data.Length
        End If
        If Not (CustomTrendBlock.Data Is Nothing) Then
            Array.Copy(CustomTrendBlock.Data, 0, Data, iCurrentByte, CustomTrendBlock.Data.Length)
            iCurrentByte += CustomTrendBlock.Data.Length
        End If
        If Not (CustomTrendBlock2.Data Is Nothing) Then
            Array.Copy(CustomTrendBlock2.Data, 0, Data, iCurrentByte, CustomTrendBlock2.Data.Length)
            iCurrentByte += CustomTrendBlock2.Data.Length
        End If
        If Not (CustomTrendBlock3.Data Is Nothing) Then
            Array.Copy(CustomTrendBlock3.Data, 0, Data, iCurrentByte, CustomTrendBlock3.Data.Length)
            iCurrentByte += CustomTrendBlock3.Data.Length
        End If

        'Write to the file
        Dim file As New FileStream(FilePath, FileMode.Create, FileAccess.Write)
        ' Only the rebuilt Data is written.
        file.Write(Data, 0, Data.Length)
        file.Close()

    End Sub

    ''' <summary>
    ''' Light conversion for listing files: only the general and fixed parameters are mapped,
    ''' matching what LoadForFileList parsed. Exceptions from either step reach the caller.
    ''' </summary>
    Public Function ConvertToInternalTraceFormatForFileList(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Not ConvertToInternalTraceFormat_GenParams(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertToInternalTraceFormat_FxdParams(Trace, FirstErrorMessage) Then
            Return False
        End If

        ' Lets later code reach this file object, and its parsed blocks, through the trace.
        Trace.TelcordiaFile = Me

        Return True

    End Function

    ''' <summary>
    ''' Full conversion into the trace, in an order that carries dependencies. FxdParams sets the
    ''' MetersPerPoint that both the point list and the event distances use, and DataPts builds the
    ''' point list that the KeyEvents span step reads. KeyEvents records launch and receive indexes
    ''' in Custom4Block, which the TT4 step then matches against spans. The TTI step runs after
    ''' FxdParams and so replaces the test date set there.
    ''' </summary>
    Public Function ConvertToInternalTraceFormat(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Not ConvertToInternalTraceFormat_GenParams(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertToInternalTraceFormat_FxdParams(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertToInternalTraceFormat_DataPts(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertToInternalTraceFormat_KeyEvents(Trace, FirstErrorMessage) Then
            Return False
        End If

        ' The results of these steps are ignored and none is wrapped in Try, so an exception in
        ' any of them, for example undecodable scope image bytes, propagates out of this function.
        ConvertToInternalTraceFormat_TTI(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_TT2(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_TT3(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_TT4(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_ScopeImage(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_ScopeImage2(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_LTSFile(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_TrendFile(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_Trend2(Trace, FirstErrorMessage)
        ConvertToInternalTraceFormat_Trend3(Trace, FirstErrorMessage)

        ' This runs before the next line, so Calculate_LinkLoss receives the file object the trace
        ' held on entry, not this one.
        Trace.Calculate_LinkLoss(Trace.TelcordiaFile)

        Trace.TelcordiaFile = Me

        Return True

    End Function

#Region "Convert FROM"

    ''' <summary>
    ''' Copies the general parameters into the trace header. Fiber type code 652 becomes the
    ''' single-mode text, 651 the multi-mode text, and any other code the unknown text. The nominal
    ''' wavelength in nm becomes picometres by ×1000, e.g. 1310 → 1310000. UserOffset is divided by
    ''' 1000, e.g. 2500 → 2.5, the unit in which ConvertToInternalTraceFormat_DataPts subtracts it
    ''' from kilometre distances.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_GenParams(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Dim str As String = ""
        If GeneralParamsBlock.FiberType = 652 Then
            str = My.Resources.str_Single_Mode
        ElseIf GeneralParamsBlock.FiberType = 651 Then
            str = My.Resources.str_Multi_Mode
        Else
            str = My.Resources.str_Unknown
        End If
        ' A missing header is created so the assignments below cannot fail on it.
        If Trace.Header Is Nothing Then
            Trace.Header = New HeaderInfo
        End If
        Trace.Header.CableID = GeneralParamsBlock.CableID.Trim
        Trace.Header.FiberID = GeneralParamsBlock.FiberID.Trim
        Trace.Header.FiberType = str
        Trace.WavelengthString = GeneralParamsBlock.NominalWavelength.ToString & " nm"
        Trace.WavelengthInPicometers = GeneralParamsBlock.NominalWavelength * 1000
        Trace.Header.LocationFrom = GeneralParamsBlock.OriginatingLocation.Trim
        Trace.Header.LocationTo = GeneralParamsBlock.TerminatingLocation.Trim
        Trace.Header.CableType = GeneralParamsBlock.CableCode.Trim
        Trace.UserOffset = CDbl(GeneralParamsBlock.UserOffset / 1000)
        Trace.Header.OperatorName = GeneralParamsBlock.Operator_.Trim
        Trace.Header.Notes = GeneralParamsBlock.Comment.Trim

        Return (True)

    End Function

    ''' <summary>
    ''' Maps the fixed parameters: wavelength overrides, a backscatter value from a fixed table,
    ''' pulse width, test date, index of refraction, thresholds, metres per point and the range
    ''' fields. Everything that later converts points to distance reads MetersPerPoint from here.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_FxdParams(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Dim ScatterCoeffeidient As Single
        Dim TestDateTime As DateTime

        ' Values above 10000 are read as tenths of a nanometre and override the nominal wavelength
        ' taken from GenParams: 15500 gives "1550 nm" and 1550000 picometres.
        If FixedParamsBlock.ActualWavelength > 10000 Then

            Trace.WavelengthString = (FixedParamsBlock.ActualWavelength / 10).ToString & " nm"
            Trace.WavelengthInPicometers = FixedParamsBlock.ActualWavelength * 100

        End If

        'This is to handle TTI files with a ActualWavelength of 1650
        If FixedParamsBlock.ActualWavelength = 1650 Then

            ' Writing into GeneralParamsBlock also changes the wavelength that its Pack saves, and
            ' lets the table below pick the 1650 rows.
            GeneralParamsBlock.NominalWavelength = 1650
            Trace.WavelengthString = GeneralParamsBlock.NominalWavelength.ToString & " nm"

        End If
        ' Two-level lookup keyed by the exact pulse width and then the exact nominal wavelength.
        ' Any pair not listed leaves the value at 0, which is stored in Trace.BackScatter as is.
        ' Example: pulse width 100 at 1550 gives 62. Within every pulse row the value rises with
        ' wavelength, and 1650 repeats the 1625 value.
        Select Case FixedParamsBlock.PulseWidth
            Case 5
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 61
                    Case 1300
                        ScatterCoeffeidient = 69
                    Case 1310
                        ScatterCoeffeidient = 70
                    Case 1490
                        ScatterCoeffeidient = 74
                    Case 1550
                        ScatterCoeffeidient = 75
                    Case 1625
                        ScatterCoeffeidient = 76
                    Case 1650
                        ScatterCoeffeidient = 76
                End Select
            Case 10
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 58
                    Case 1300
                        ScatterCoeffeidient = 66
                    Case 1310
                        ScatterCoeffeidient = 67
                    Case 1490
                        ScatterCoeffeidient = 71
                    Case 1550
                        ScatterCoeffeidient = 72
                    Case 1625
                        ScatterCoeffeidient = 73
                    Case 1650
                        ScatterCoeffeidient = 73
                End Select
            Case 20
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 55
                    Case 1300
                        ScatterCoeffeidient = 63
                    Case 1310
                        ScatterCoeffeidient = 64
                    Case 1490
                        ScatterCoeffeidient = 68
                    Case 1550
                        ScatterCoeffeidient = 69
                    Case 1625
                        ScatterCoeffeidient = 70
                    Case 1650
                        ScatterCoeffeidient = 70
                End Select
            Case 30
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 53
                    Case 1300
                        ScatterCoeffeidient = 61
                    Case 1310
                        ScatterCoeffeidient = 62
                    Case 1490
                        ScatterCoeffeidient = 66
                    Case 1550
                        ScatterCoeffeidient = 67
                    Case 1625
                        ScatterCoeffeidient = 68
                    Case 1650
                        ScatterCoeffeidient = 68
                End Select
            Case 100
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 48
                    Case 1300
                        ScatterCoeffeidient = 56
                    Case 1310
                        ScatterCoeffeidient = 57
                    Case 1490
                        ScatterCoeffeidient = 61
                    Case 1550
                        ScatterCoeffeidient = 62
                    Case 1625
                        ScatterCoeffeidient = 63
                    Case 1650
                        ScatterCoeffeidient = 63
                End Select
            Case 300
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 43
                    Case 1300
                        ScatterCoeffeidient = 51
                    Case 1310
                        ScatterCoeffeidient = 52
                    Case 1490
                        ScatterCoeffeidient = 56
                    Case 1550
                        ScatterCoeffeidient = 57
                    Case 1625
                        ScatterCoeffeidient = 58
                    Case 1650
                        ScatterCoeffeidient = 58
                End Select
            Case 1000
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 38
                    Case 1300
                        ScatterCoeffeidient = 46
                    Case 1310
                        ScatterCoeffeidient = 47
                    Case 1490
                        ScatterCoeffeidient = 51
                    Case 1550
                        ScatterCoeffeidient = 52
                    Case 1625
                        ScatterCoeffeidient = 53
                    Case 1650
                        ScatterCoeffeidient = 53
                End Select
            Case 3000
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 33
                    Case 1300
                        ScatterCoeffeidient = 41
                    Case 1310
                        ScatterCoeffeidient = 42
                    Case 1490
                        ScatterCoeffeidient = 46
                    Case 1550
                        ScatterCoeffeidient = 47
                    Case 1625
                        ScatterCoeffeidient = 48
                    Case 1650
                        ScatterCoeffeidient = 48
                End Select
            Case 10000
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 28
                    Case 1300
                        ScatterCoeffeidient = 36
                    Case 1310
                        ScatterCoeffeidient = 37
                    Case 1490
                        ScatterCoeffeidient = 41
                    Case 1550
                        ScatterCoeffeidient = 42
                    Case 1625
                        ScatterCoeffeidient = 43
                    Case 1650
                        ScatterCoeffeidient = 43
                End Select
            Case 20000
                Select Case GeneralParamsBlock.NominalWavelength
                    Case 850
                        ScatterCoeffeidient = 25
                    Case 1300
                        ScatterCoeffeidient = 33
                    Case 1310
                        ScatterCoeffeidient = 34
                    Case 1490
                        ScatterCoeffeidient = 38
                    Case 1550
                        ScatterCoeffeidient = 39
                    Case 1625
                        ScatterCoeffeidient = 40
                    Case 1650
                        ScatterCoeffeidient = 40
                End Select
        End Select

        ' Pulse width is copied unchanged into nanoseconds and into text, e.g. 100 → "100 ns".
        Trace.PulseWidthInNanoseconds = FixedParamsBlock.PulseWidth
        Trace.PulseWidthString = Trace.PulseWidthInNanoseconds.ToString & " ns"
        ' UTC counts seconds added to the base DateTime built on the previous line. A result
        ' before year 2000 or after 3000, such as one from a stored 0, is treated as unusable.
        TestDateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0)
        TestDateTime = TestDateTime.AddSeconds(FixedParamsBlock.UTC)
        If TestDateTime.Year < 2000 Or TestDateTime.Year > 3000 Then

            ' Fallback order: the trace file's creation time when the trace has a path, otherwise
            ' the base DateTime itself.
            If Not Trace.FilePath Is Nothing Then
                TestDateTime = IO.File.GetCreationTime(Trace.FilePath)
            Else
                TestDateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0)
            End If

        End If
        Trace.Header.TestDate = TestDateTime
        ' IOR is held as text on the trace; the range calculation below and
        ' ConvertFromInternalTraceFormat_FxdParams parse it back into a number.
        Trace.IOR = FixedParamsBlock.IOR.ToString
        Trace.DistanceUnit = FixedParamsBlock.DistanceUnit
        Trace.BackScatter = ScatterCoeffeidient

        ' The average count becomes the trace's scan-time setting through
        ' Util.GetScanTimeFromNumAverageSetting; a nonzero CompleteAverages in TT2 later
        ' overwrites it.
        Trace.CurrentAverage = Util.GetScanTimeFromNumAverageSetting(FixedParamsBlock.NumAverages)

        Trace.dBOffset = "0"
        ' Thresholds are stored in thousandths. LossThresh 200 gives 0.2 for both splice and
        ' connector loss, and ReflThresh 40000 gives -40 because the sign is flipped.
        Trace.Thresholds.SpliceLoss.Value = CSng(FixedParamsBlock.LossThresh / 1000)
        Trace.Thresholds.ConnectorLoss.Value = Trace.Thresholds.SpliceLoss.Value
        Trace.Thresholds.Reflectance.Value = CSng((FixedParamsBlock.ReflThresh / 1000) * -1)

        'Both reflectances at the same time??  Buuuut, there is TTI file with reflectance threshold value of 0.... and with the reflectance test disabled.  So many special cases......
        If Trace.Thresholds.Reflectance.Value = 0 Then
            Trace.Thresholds.Reflectance.Enabled = False
        End If
        ' FixedParamsBlock.Parse has already multiplied the stored value by 10, so a stored 300
        ' arrives as 3000 and becomes 3.0.
        Trace.Thresholds.EOF.Value = CSng(FixedParamsBlock.EOFThresh / 1000)
        ' Metres per point come from the sample spacing and the index of refraction plus the
        ' global adjustment. Example: DataSpacing 1000000 with IOR 1.499 and no adjustment gives
        ' 1000000 / 333564 ≈ 2.998. ConvertToInternalTraceFormat_DataPts uses the same formula for
        ' TTI files.
        Trace.MetersPerPoint = (CDbl(FixedParamsBlock.DataSpacing) / 333564.0#) * (1.499 / (FixedParamsBlock.IOR + frmMain.Global_IOR_Adjustment))

        ' With AcquisitionRange 0 the range fields keep their previous values;
        ' ConvertToInternalTraceFormat_DataPts later estimates RangeInMeters if it is still 0.
        If Not FixedParamsBlock.AcquisitionRange = 0 Then

            Dim RangeInMeters As Double
            ' Example: AcquisitionRange 500000 with IOR 1.5 and no adjustment gives 500000 ×
            ' 0.0299792458 / 1.5 ≈ 9993.08 metres, rounded to 9993 for RangeInMeters.
            RangeInMeters = FixedParamsBlock.AcquisitionRange * (0.0299792458 / (CDbl(Trace.IOR) + frmMain.Global_IOR_Adjustment))
            Trace.Range.InMeters = RangeInMeters
            Trace.RangeInMeters = CInt(Math.Round(RangeInMeters, 0))

        End If

        'If the TTI Format is in KM, then the distance units is always in mt and you have to multiply by 10
        If SupplierParamsBlock.TTIFile Then
            ' In the "mt" case, values of 1000 or more are shown in Km, e.g. 2000 gives "2 Km" and
            ' 500 gives "500 mt". Any other unit is divided by 10, e.g. 25 with "km" gives "2.5
            ' km".
            If Trace.DistanceUnit = "mt" Then
                If FixedParamsBlock.AcquisitionRangeDistance >= 1000 Then
                    Trace.RangeString = (FixedParamsBlock.AcquisitionRangeDistance / 1000).ToString & " Km"
                Else
                    Trace.RangeString = FixedParamsBlock.AcquisitionRangeDistance.ToString & " " & Trace.DistanceUnit
                End If
            Else
                Trace.RangeString = (FixedParamsBlock.AcquisitionRangeDistance / 10).ToString & " " & FixedParamsBlock.DistanceUnit
            End If
        Else

            ' For other suppliers the stored range distance wins when nonzero. Otherwise the text
            ' is derived from the rounded RangeInMeters for KM or MT in any letter case, and any
            ' other unit leaves RangeString unchanged.
            If Not FixedParamsBlock.AcquisitionRangeDistance = 0 Then
                Trace.RangeString = FixedParamsBlock.AcquisitionRangeDistance.ToString & " " & FixedParamsBlock.DistanceUnit
            Else
                If Not FixedParamsBlock.AcquisitionRange = 0 Then
                    If FixedParamsBlock.DistanceUnit.ToUpper = "KM" Then
                        Trace.RangeString = (Trace.RangeInMeters / 1000).ToString & " " & FixedParamsBlock.DistanceUnit
                    ElseIf FixedParamsBlock.DistanceUnit.ToUpper = "MT" Then
                        Trace.RangeString = (Trace.RangeInMeters).ToString & " " & FixedParamsBlock.DistanceUnit
                    End If
                End If
            End If

        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Rebuilds the trace's point list from the first scale-factor set of the data points. Each
    ''' sample index becomes a distance in the file's distance unit, and each sample a Y value below
    ''' a fixed baseline. It also estimates RangeInMeters when no range has been set. TT4 calls it
    ''' again after flagging the launch span, and each call replaces the list rather than appending
    ''' to it.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_DataPts(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Dim IOR_light_speed As Object
        Dim meters_per_point As Double

        ' TTI files use the same formula as ConvertToInternalTraceFormat_FxdParams. Other files
        ' scale DataSpacing by 0.0299792458 over the index of refraction and divide by 10000, e.g.
        ' 100000 with IOR 1.5 gives about 0.19986 metres per point.
        If SupplierParamsBlock.TTIFile Then

            meters_per_point = (CDbl(FixedParamsBlock.DataSpacing) / 333564.0#) * (1.499 / (FixedParamsBlock.IOR + frmMain.Global_IOR_Adjustment))

        Else

            IOR_light_speed = 0.0299792458 / (FixedParamsBlock.IOR + frmMain.Global_IOR_Adjustment)
            meters_per_point = (FixedParamsBlock.DataSpacing * IOR_light_speed) / 10000

        End If

        ' The estimated length is metres per point times the point count. When no range is known
        ' it is mapped to a fixed step: above 192000 gives 256000, and each lower threshold
        ' halves. Examples: 20000 → 16000 and 5000 → 4000, with 250 for 375 or less.
        Dim approx_range_meters As Double = meters_per_point * DataPointsBlock.NumDataPoints
        If Trace.RangeInMeters = 0 Then

            If approx_range_meters > (96000.0# * 2.0) Then
                Trace.RangeInMeters = CInt(256000)
            ElseIf approx_range_meters > (96000.0#) Then
                Trace.RangeInMeters = CInt(128000)
            ElseIf approx_range_meters > (48000.0#) Then
                Trace.RangeInMeters = CInt(64000)
            ElseIf approx_range_meters > (24000.0#) Then
                Trace.RangeInMeters = CInt(32000)
            ElseIf approx_range_meters > (12000.0#) Then
                Trace.RangeInMeters = CInt(16000)
            ElseIf approx_range_meters > (6000.0#) Then
                Trace.RangeInMeters = CInt(8000)
            ElseIf approx_range_meters > (3000.0#) Then
                Trace.RangeInMeters = CInt(4000)
            ElseIf approx_range_meters > (1500.0#) Then
                Trace.RangeInMeters = CInt(2000)
            ElseIf approx_range_meters > (750.0#) Then
                Trace.RangeInMeters = CInt(1000)
            ElseIf approx_range_meters > (375.0#) Then
                Trace.RangeInMeters = CInt(500)
            Else
                Trace.RangeInMeters = CInt(250)
            End If
        End If

        'Launch location should be set to after the launch cable / fiber coil
        Trace.ZedGraph.PointList = New ZedGraph.PointPairList()
        ' The launch location is converted to the file's unit with the same factors as the point
        ' distances, so the two can be subtracted directly.
        Dim launch_loc As Object = Trace.GetLaunchLocationInKm()
        If FixedParamsBlock.DistanceUnit.ToUpper = "KF" Then
            launch_loc = launch_loc * 3.28084
        ElseIf FixedParamsBlock.DistanceUnit.ToUpper = "FT" Then
            launch_loc = launch_loc * 3280.84
        ElseIf FixedParamsBlock.DistanceUnit.ToUpper = "MI" Then
            launch_loc = launch_loc * 0.621371
        End If
        ' Distance per point is the index × metres per point in km, minus UserOffset, converted
        ' from km for KF, FT or MI, minus the launch location. Example: 2 m per point, index 1000,
        ' offset 0.5 and unit FT give (2 - 0.5) × 3280.84 ≈ 4921.26 before the launch shift. Any
        ' other unit stays in km.
        For i As Integer = 0 To DataPointsBlock.NumDataPoints - 1

            Dim distance As Double = (i * (meters_per_point / 1000.0#)) - Trace.UserOffset
            If FixedParamsBlock.DistanceUnit.ToUpper = "KF" Then
                distance = distance * 3.28084
            ElseIf FixedParamsBlock.DistanceUnit.ToUpper = "FT" Then
                distance = distance * 3280.84
            ElseIf FixedParamsBlock.DistanceUnit.ToUpper = "MI" Then
                distance = distance * 0.621371
            End If

            distance = distance - launch_loc

            If SupplierParamsBlock.TTIFile Then
                'Trace uses 40 for the baseline location and an 24 unit Y Unit range
                Trace.ZedGraph.PointList.Add(distance, 40 - (DataPointsBlock.DataPointsForScaleFactor(0)(i) / 1000.0#))
            Else
                'Trace uses 64 for the baseline location and an 32 unit Y Unit range
                Trace.ZedGraph.PointList.Add(distance, 64 - (DataPointsBlock.DataPointsForScaleFactor(0)(i) / 1000.0#))
            End If

        Next


        Return (True)

    End Function

    ''' <summary>
    ''' Finds the first point after StartIndex where the trace has levelled out. A window of at
    ''' least 14 points slides forward one point at a time until the fitted drop per kilometre
    ''' across it falls below a wavelength-dependent limit. Returns the window's first index, or
    ''' StartIndex when the window reaches EndIndex - 1 without levelling.
    ''' </summary>
    Function FindLaunchLevelIndex(ByVal StartIndex As Integer, ByVal EndIndex As Integer, ByRef Trace As OTDR_Trace_Class) As Integer

        Dim i0 As Integer
        Dim i1 As Integer
        Dim min_dist As Object
        Dim threshold As Integer

        ' The limit is 5 below 1350 nm (1350000 picometres) and 2 at or above it, in trace Y units
        ' per kilometre.
        If Trace.WavelengthInPicometers < (1350 * 1000) Then
            threshold = 5
        Else
            threshold = 2
        End If

        ' The starting gap in points comes from the pulse width: pulse ns divided by 10, over
        ' metres per point, with a minimum of 5. The window starts 1.5 gaps after StartIndex.
        min_dist = (Trace.PulseWidthInNanoseconds / 10) / Trace.MetersPerPoint
        If min_dist < 5 Then
            min_dist = 5
        End If
        ' The Double result is rounded into an Integer with round-half-to-even. Example: 100 ns at
        ' 2 m per point gives a gap of 5, so StartIndex 0 yields 7.5 → 8 and StartIndex 1 yields
        ' 8.5 → 8. The window then ends 14 points later, because the gap is raised to 14.
        i0 = StartIndex + min_dist * 1.5
        If min_dist < 14 Then
            min_dist = 14
        End If
        i1 = i0 + min_dist
        Dim pt0 = Trace.ZedGraph.PointList(i0)
        Dim pt1 = Trace.ZedGraph.PointList(i1)
        Dim data As ZedGraph.PointPairList
        ' Each pass copies the window's points, fits a straight line between its first and last X,
        ' and measures the fitted drop over the window's length in kilometres.
        Do

            data = New ZedGraph.PointPairList()
            Dim num_points As Integer = 0
            Dim x0 As Double = Trace.ZedGraph.PointList(i0).X
            Dim x1 As Double = Trace.ZedGraph.PointList(i1).X
            For i As Integer = i0 To i1

                data.Add(Trace.ZedGraph.PointList(i))
                num_points = num_points + 1

            Next

            data = data.LinearRegression(data, num_points, x0, x1)
            ' The X span is in the display unit, so it is converted with
            ' UoM.Convert_FromCurrent_ToKilometers before the slope is formed.
            Dim distance_km As Double = UoM.Convert_FromCurrent_ToKilometers(CDbl(data(data.Count - 1).X) - data(0).X)

            ' The drop is the first fitted Y minus the last, so a falling trace gives a positive
            ' slope; a flat or rising window also passes.
            If ((CDbl(data(0).Y) - data(data.Count - 1).Y) / distance_km) < threshold Then Exit Do

            i0 = i0 + 1
            i1 = i1 + 1
            ' Gives up once the window would end within one point of EndIndex, returning
            ' StartIndex as the level point.
            If i1 > EndIndex - 1 Then
                Return StartIndex
            End If

            pt0 = Trace.ZedGraph.PointList(i0)
            pt1 = Trace.ZedGraph.PointList(i1)

        Loop

        Return i0

    End Function

    ''' <summary>
    ''' Turns the parsed key events into trace events. For each event in time order it first adds a
    ''' span from the previous event to it, then the event itself. It finishes by deriving the link
    ''' distance and, when not already set, the link loss. It also writes Custom4Block.LaunchIndex
    ''' and ReceiveIndex from A and R codes, which ConvertToInternalTraceFormat_TT4 relies on. The
    ''' point list and MetersPerPoint must be set first.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_KeyEvents(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Dim min_splice_index As Integer = 0
        Dim BeginningEvent As OTDR_Event_Class = Nothing
        Dim FixGainedTTIFile As Boolean = False
        Dim DBEventPosition As Double = 0
        Dim ReceiveIndex As Integer = 0

        If Trace.Events Is Nothing Then
            Trace.Events.Collection = New Collection
        End If
        ' Clearing lets the conversion run again on the same trace without duplicate keys.
        Trace.Events.Collection.Clear()

        Dim tti_event As TelcordiaKeyEventsBlock.TelcordiaKeyEvent
        ' Events arrive sorted by propagation time from KeyEventsBlock.Parse. The first event
        ' whose second code letter is L ends the walk, so it and every later event are left out;
        ' AttemptToFixOldTTIFileWithNoEnd marks such a trailing duplicate with L.
        For i As Integer = 0 To KeyEventsBlock.Events.Length - 1

            tti_event = KeyEventsBlock.Events(i)
            If CStr(tti_event.EventCode(1)) = "L" Then
                Exit For
            End If

            Try

                ' The span runs from the previous event's index, or 0 for the first, to this
                ' event. Its start is moved forward to where FindLaunchLevelIndex finds the trace
                ' level.
                Dim span_event As New OTDR_Event_Class(Trace)
                ' An exception anywhere in the span step skips the span; the event is still added.
                span_event.SpanBeginIndex = FindLaunchLevelIndex(min_splice_index, tti_event.DataPointIndex, Trace)
                span_event.SpanEndIndex = tti_event.DataPointIndex
                span_event.Index = span_event.SpanBeginIndex
                span_event.Flags.Span = True
                span_event.TwoPoint = Trace.ZedGraph.PointList(span_event.SpanBeginIndex).Y - Trace.ZedGraph.PointList(span_event.SpanEndIndex).Y
                ' The slope uses the levelled part only, then the stored length is replaced by the
                ' whole gap from the previous event. Example: previous event 100, level start 120,
                ' event 600 and 2 m per point give a slope over 0.96 km and a stored length of 1.0
                ' km.
                span_event.DistanceInKilometers = ((span_event.SpanEndIndex - span_event.SpanBeginIndex) * Trace.MetersPerPoint) / 1000
                span_event.dBPerKilometer = span_event.TwoPoint / span_event.DistanceInKilometers
                span_event.DistanceInKilometers = ((span_event.SpanEndIndex - min_splice_index) * Trace.MetersPerPoint) / 1000
                ' The next span starts at this event.
                min_splice_index = span_event.SpanEndIndex

                ' An R event stores the level start of its span; ConvertToInternalTraceFormat_TT4
                ' later flags as Receive the span whose SpanBeginIndex equals it.
                If CStr(tti_event.EventCode(1)) = "R" Then
                    Custom4Block.ReceiveIndex = span_event.SpanBeginIndex
                End If

                'Older BKT 10G-S Files have incorrect Receive location of 0
                If Custom4Block.ReceiveIndex And (ReceiveIndex = 0) And (tti_event.DataPointIndex > Custom4Block.ReceiveIndex) Then
                    ReceiveIndex = tti_event.DataPointIndex
                End If

                ' An A event stores its span's end. ConvertToInternalTraceFormat_TT4 flags that
                ' span as Launch, and the link loss below starts there.
                If CStr(tti_event.EventCode(1)) = "A" Then
                    Custom4Block.LaunchIndex = span_event.SpanEndIndex
                End If

                ' Spans with a negative length are left out. Keys are the index text followed by
                ' "S", so a span and its event at the same index do not collide; a repeated key
                ' throws and skips the span.
                If span_event.DistanceInKilometers >= 0 Then
                    Trace.Events.Collection.Add(span_event, span_event.Index.ToString & "S")
                End If

            Catch ex As Exception
                ' After any failure the next span still starts at this event's index.
                min_splice_index = tti_event.DataPointIndex
            End Try

            Dim ev As New OTDR_Event_Class(Trace)
            ' File values are in thousandths: dBPerKm 350 → 0.35, EventLoss 500 → 0.5, reflectance
            ' -45000 → -45.
            ev.dBPerKilometer = tti_event.dBPerKm / 1000
            ' The distance comes from the point index, not from DistanceInKmX1000, so it matches
            ' the point list's scale.
            ev.DistanceInKilometers = (tti_event.DataPointIndex * Trace.MetersPerPoint) / 1000
            ev.PropagationTime = tti_event.EventPropagationTime
            ev.Index = tti_event.DataPointIndex
            ev.Loss = tti_event.EventLoss / 1000
            ev.Reflectance = tti_event.EventReflectance / 1000
            ev.TwoPoint = tti_event.TwoPointLoss / 1000

            ' First code letter: 0 is non-reflective, 1 reflective, 2 reflective and saturated, 3
            ' macro. Any other letter sets no flag.
            If CStr(tti_event.EventCode(0)) = "0" Then
                ev.Flags.Reflective = False
            ElseIf CStr(tti_event.EventCode(0)) = "1" Then
                ev.Flags.Reflective = True
            ElseIf CStr(tti_event.EventCode(0)) = "2" Then
                ev.Flags.Reflective = True
                ev.Flags.Saturated = True
            ElseIf CStr(tti_event.EventCode(0)) = "3" Then
                ev.Flags.Macro = True
            End If

            ' BeginningEvent ends as the last E event seen, and that event drives the link
            ' distance and loss below.
            If CStr(tti_event.EventCode(1)) = "E" Then
                ev.Flags.EOF = True
                BeginningEvent = ev
            Else
                ev.Flags.EOF = False
            End If

            ' P and Q events estimate a splitter count from the loss in 3 dB bands, with Q's bands
            ' 1 dB lower. A loss of 5.5 gives 2 for P but 4 for Q, and 18 or more gives 64 for
            ' either.
            If CStr(tti_event.EventCode(1)) = "P" Then
                ev.Flags.PON_3_6_9 = True
                Trace.PON_3_6_9 = True

                If ev.Loss < 6 Then
                    ev.SplitterCount = 2
                ElseIf ev.Loss < 9 Then
                    ev.SplitterCount = 4
                ElseIf ev.Loss < 12 Then
                    ev.SplitterCount = 8
                ElseIf ev.Loss < 15 Then
                    ev.SplitterCount = 16
                ElseIf ev.Loss < 18 Then
                    ev.SplitterCount = 32
                Else
                    ev.SplitterCount = 64
                End If

            ElseIf CStr(tti_event.EventCode(1)) = "Q" Then
                ev.Flags.PON_2_5_8 = True
                Trace.PON_2_5_8 = True

                If ev.Loss < 5 Then
                    ev.SplitterCount = 2
                ElseIf ev.Loss < 8 Then
                    ev.SplitterCount = 4
                ElseIf ev.Loss < 11 Then
                    ev.SplitterCount = 8
                ElseIf ev.Loss < 14 Then
                    ev.SplitterCount = 16
                ElseIf ev.Loss < 17 Then
                    ev.SplitterCount = 32
                Else
                    ev.SplitterCount = 64
                End If

            Else
                ev.Flags.PON_3_6_9 = False
                ev.Flags.PON_2_5_8 = False
                ev.SplitterCount = 0
            End If

            Try
                ' Events are keyed by index, so a second event at the same index makes Add throw
                ' and is dropped silently.
                Trace.Events.Collection.Add(ev, ev.Index)
            Catch ex As Exception
            End Try

        Next

        ' ORL is stored in thousandths, e.g. 45000 → 45.
        Trace.Link.ORL = KeyEventsBlock.OpticalReturnLoss / 1000

        If Not BeginningEvent Is Nothing Then

            ' DBEventPosition is not changed anywhere in this method, so the link distance is the
            ' E event's distance.
            Trace.Link.DistanceInKilometers = BeginningEvent.DistanceInKilometers - DBEventPosition
            ' A link loss already present on the trace is kept.
            If Trace.Link.Loss = 0 Then
                Dim StartLoc As Integer
                Dim EndLoc As Integer
                ' Start point: the launch index from an A event or from TT4, else the level point
                ' before the first real event. The Collection is 1-based, and item 1 is normally
                ' that event's span, in which case item 2 is the event.
                If Not Custom4Block.LaunchIndex = 0 Then
                    StartLoc = Custom4Block.LaunchIndex
                Else
                    Dim ev As OTDR_Event_Class = Trace.Events.Collection(1)
                    If ev.Flags.Span = True Then
                        ev = Trace.Events.Collection(2)
                    End If
                    StartLoc = FindLaunchLevelIndex(0, ev.Index, Trace)
                End If

                ' The stored receive index is used only when it is nonzero, inside the point
                ' range, and the local ReceiveIndex has been set. Custom4Block.Parse turns a
                ' stored 0 into 2147483647, which fails the range test, so the E event's index is
                ' used instead.
                If Custom4Block.ReceiveIndex <> 0 AndAlso (Custom4Block.ReceiveIndex < (DataPointsBlock.NumDataPoints - 1)) AndAlso ReceiveIndex <> 0 Then
                    EndLoc = Custom4Block.ReceiveIndex
                Else
                    EndLoc = BeginningEvent.Index
                End If
                ' Loss is the drop in Y between the two points, and those points are kept as the
                ' link span.
                Trace.Link.Loss = Trace.ZedGraph.PointList(StartLoc).Y - Trace.ZedGraph.PointList(EndLoc).Y
                Trace.Link.SpanStart = StartLoc
                Trace.Link.SpanEnd = EndLoc
            End If

        Else

            ' Without an E event the link length is the distance of the last non-span event in
            ' collection order, or 0 when there is none.
            Dim LastEventOnTrace As OTDR_Event_Class = Nothing
            For Each ev As OTDR_Event_Class In Trace.Events.Collection
                If ev.Flags.Span = False Then
                    LastEventOnTrace = ev
                End If
            Next
            If LastEventOnTrace Is Nothing Then
                Trace.Link.DistanceInKilometers = 0
            Else
                Trace.Link.DistanceInKilometers = LastEventOnTrace.DistanceInKilometers
            End If

        End If

        If FixGainedTTIFile Then
            ConvertToInternalTraceFormat_DataPts(Trace, FirstErrorMessage)
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Replaces the test date from FxdParams, and sets TimeStamp, with the TTI block's date. When
    ''' that block was absent, DotNetDate keeps its default DateTime value and is still applied.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_TTI(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Trace.Header.TestDate = CustomBlock.DotNetDate
        Trace.TimeStamp = CustomBlock.DotNetDate

        Return (True)

    End Function

    ''' <summary>
    ''' Both thresholds are marked valid and enabled whatever the file holds. LinkThresh is in
    ''' thousandths (1500 → 1.5) and ORLThresh in tenths (275 → 27.5), each rounded to 2 places.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_TT2(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Trace.Thresholds.LinkLoss.Valid = True
        Trace.Thresholds.LinkLoss.Enabled = True
        Trace.Thresholds.LinkLoss.Value = Math.Round(Custom2Block.LinkThresh / 1000.0F, 2)

        Trace.Thresholds.SystemORL.Valid = True
        Trace.Thresholds.SystemORL.Enabled = True
        Trace.Thresholds.SystemORL.Value = Math.Round(Custom2Block.ORLThresh / 10.0F, 2)

        ' A nonzero average count replaces, with the count as text, the scan-time setting derived
        ' in ConvertToInternalTraceFormat_FxdParams.
        If Custom2Block.CompleteAverages Then

            Trace.CurrentAverage = CStr(Custom2Block.CompleteAverages)

        End If

    End Function

    ''' <summary>
    ''' Copies job, customer and company; ConvertToInternalTraceFormat_Trend2 runs later and
    ''' overwrites all three when a TREND2 block was parsed.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_TT3(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Trace.Header.JobID = Custom3Block.JobID
        Trace.Header.Customer = Custom3Block.Customer
        Trace.Header.Company = Custom3Block.Company

        Return (True)

    End Function

    ''' <summary>
    ''' Restores cursor, splice offset and zoom state, then flags the launch and receive spans
    ''' recorded by ConvertToInternalTraceFormat_KeyEvents. Only SpliceOffsets 0 to 7 are copied.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_TT4(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Trace.CursorAIndex = Custom4Block.CursorAIndex
        Trace.CursorBIndex = Custom4Block.CursorBIndex

        For i As Integer = 0 To 7
            Trace.SpliceOffset(i) = Custom4Block.SpliceOffsets(i)
        Next i

        Trace.ActiveCursor = Custom4Block.ActiveCursor
        Trace.Zoom = Custom4Block.Zoom
        Trace.ZoomY = Custom4Block.ZoomY

        ' The first span ending at the launch index is flagged Launch. The point list is then
        ' rebuilt, so its X values are recomputed with the launch location the trace reports after
        ' that flag is set.
        For Each ev As OTDR_Event_Class In Trace.Events.Collection

            If ev.Flags.Span = True Then
                If ev.SpanEndIndex = Custom4Block.LaunchIndex Then
                    ev.Flags.Launch = True
                    ConvertToInternalTraceFormat_DataPts(Trace, FirstErrorMessage)
                    Exit For
                End If
            End If

        Next

        ' The first span starting at the receive index is flagged Receive; with no match nothing
        ' is flagged.
        For Each ev As OTDR_Event_Class In Trace.Events.Collection

            If ev.Flags.Span = True Then
                If ev.SpanBeginIndex = Custom4Block.ReceiveIndex Then
                    ev.Flags.Receive = True
                    Exit For
                End If
            End If

        Next

        Return (True)

    End Function

    ''' <summary>
    ''' No image bytes means there is nothing to show. Otherwise the bytes are decoded through
    ''' Image.FromStream, which throws on data it cannot decode.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_ScopeImage(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomScopeImageBlock.ImageRaw Is Nothing = True Then
            Return True
        End If
        Trace.ScopeImage = Image.FromStream(New IO.MemoryStream(CustomScopeImageBlock.ImageRaw))

        Return (True)

    End Function

    Private Function ConvertToInternalTraceFormat_ScopeImage2(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomScopeImageBlock2.ImageRaw Is Nothing = True Then
            Return True
        End If
        Trace.ScopeImage2 = Image.FromStream(New IO.MemoryStream(CustomScopeImageBlock2.ImageRaw))

        Return (True)

    End Function

    ''' <summary>
    ''' Builds the trace's LTS object from the raw bytes kept by CustomLTSBlock.Parse.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_LTSFile(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomLTSBlock.LTSFile Is Nothing Then
            Return (True)
        End If

        Trace.LTSFile = New Class_LTS_File(CustomLTSBlock.LTSFile.raw)

    End Function

    ''' <summary>
    ''' Copies the trend header and limit settings into Trace.TrendData, and picks the trace's test
    ''' standard from the stored standard text.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_TrendFile(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomTrendBlock Is Nothing Then Return True
        ' Parse sets BlockID only once the block name has matched, so a Nothing value is taken as
        ' no usable TREND block and the trace is left untouched.
        If CustomTrendBlock.BlockID Is Nothing Then Return True
        Trace.TrendData.TrendFile = True

        Trace.TrendData.CalibrationDate = CustomTrendBlock.CalibrationDate
        Trace.TrendData.ModelNumber = CustomTrendBlock.ModelNumber
        Trace.TrendData.SerialNumber = CustomTrendBlock.SerialNumber
        Trace.TrendData.TestStandard = CustomTrendBlock.TestStandard
        Trace.TrendData.VersionNumber = CustomTrendBlock.VersionNumber
        Trace.TrendData.SpliceLossEnabled = CustomTrendBlock.SpliceLossEnabled
        Trace.TrendData.ConnectorLossEnabled = CustomTrendBlock.ConnectorLossEnabled
        Trace.TrendData.SystemORLEnabled = CustomTrendBlock.SystemORLEnabled
        Trace.TrendData.LinkLossEnabled = CustomTrendBlock.LinkLossEnabled
        Trace.TrendData.LengthEnabled = CustomTrendBlock.LengthEnabled
        Trace.TrendData.AttenuationEnabled = CustomTrendBlock.AttenuationEnabled
        Trace.TrendData.SpliceLossMax = CustomTrendBlock.SpliceLossMax
        Trace.TrendData.ConnectorLossMax = CustomTrendBlock.ConnectorLossMax
        Trace.TrendData.SystemORLMax = CustomTrendBlock.SystemORLMax
        Trace.TrendData.LinkLossMax = CustomTrendBlock.LinkLossMax
        Trace.TrendData.LengthMax = CustomTrendBlock.LengthMax
        Trace.TrendData.AttenuationMax = CustomTrendBlock.AttenuationMax

        ' The standard text is matched by substring in this order, and the first hit wins. The
        ' fixed-width field may carry trailing zero characters, which Contains does not mind.
        If CustomTrendBlock.TestStandard.Contains("ANSI/TIA 568.3-E: 2022") Then
            Trace.TestStandard = frmMain.STANDARD_ANSI_TIA_568_3_E_2022
        ElseIf CustomTrendBlock.TestStandard.Contains("ISO/IEC 14763-3: 2014") Then
            Trace.TestStandard = frmMain.STANDARD_ISO_IEC_14763_3_2014
        ElseIf CustomTrendBlock.TestStandard.Contains("ISO/IEC 11801-2017") Then
            Trace.TestStandard = frmMain.STANDARD_ISO_IEC_11801_2017
        ElseIf CustomTrendBlock.TestStandard.Contains("EN 50173: 2018") Then
            Trace.TestStandard = frmMain.STANDARD_EN_50173_2018
        ElseIf CustomTrendBlock.TestStandard.Contains("1G-SX OM1") Then
            Trace.TestStandard = frmMain.STANDARD_1G_SX_OM1
        ElseIf CustomTrendBlock.TestStandard.Contains("1G-SX OM2") Then
            Trace.TestStandard = frmMain.STANDARD_1G_SX_OM2
        ElseIf CustomTrendBlock.TestStandard.Contains("1G-LX OMx") Then
            Trace.TestStandard = frmMain.STANDARD_1G_LX_OMX
        ElseIf CustomTrendBlock.TestStandard.Contains("10G-S OM3") Then
            Trace.TestStandard = frmMain.STANDARD_10G_S_OM3
        ElseIf CustomTrendBlock.TestStandard.Contains("10G-S OM4") Then
            Trace.TestStandard = frmMain.STANDARD_10G_S_OM4
        ElseIf CustomTrendBlock.TestStandard.Contains("10G-LX4 OMx") Then
            Trace.TestStandard = frmMain.STANDARD_10G_LX4_OMX
        ElseIf CustomTrendBlock.TestStandard.Contains("40G-SR4 OM3") Then
            Trace.TestStandard = frmMain.STANDARD_40G_SR4_OM3
        ElseIf CustomTrendBlock.TestStandard.Contains("40G-SR4 OM4") Then
            Trace.TestStandard = frmMain.STANDARD_40G_SR4_OM4
        ElseIf CustomTrendBlock.TestStandard.Contains("100G-SR4 OM3") Then
            Trace.TestStandard = frmMain.STANDARD_100G_SR4_OM3
        ElseIf CustomTrendBlock.TestStandard.Contains("100G-SR4 OM4") Then
            Trace.TestStandard = frmMain.STANDARD_100G_SR4_OM4
        ElseIf CustomTrendBlock.TestStandard.Contains("100G-SR10 OM3") Then
            Trace.TestStandard = frmMain.STANDARD_100G_SR10_OM3
        ElseIf CustomTrendBlock.TestStandard.Contains("100G-SR10 OM4") Then
            Trace.TestStandard = frmMain.STANDARD_100G_SR10_OM4
        ElseIf CustomTrendBlock.TestStandard.Contains("1G-LX SM") Then
            Trace.TestStandard = frmMain.STANDARD_1G_LX_SM
        ElseIf CustomTrendBlock.TestStandard.Contains("10G-LX4 SM") Then
            Trace.TestStandard = frmMain.STANDARD_10G_LX4_SM
        ElseIf CustomTrendBlock.TestStandard.Contains("10G-E SM") Then
            Trace.TestStandard = frmMain.STANDARD_10G_E_SM
        ElseIf CustomTrendBlock.TestStandard.Contains("10G-L SM") Then
            Trace.TestStandard = frmMain.STANDARD_10G_L_SM
        ElseIf CustomTrendBlock.TestStandard.Contains("40G-LR4 SM") Then
            Trace.TestStandard = frmMain.STANDARD_40G_LR4_SM
        ElseIf CustomTrendBlock.TestStandard.Contains("100G-LR4 SM") Then
            Trace.TestStandard = frmMain.STANDARD_100G_LR4_SM
        Else
            ' With no recognised text the trace has no standard object, and the shown standard
            ' becomes the manual-limits text, replacing the text copied above.
            Trace.TestStandard = Nothing
            Trace.TrendData.TestStandard = My.Resources.str_Manual_Limits
        End If

    End Function

    ''' <summary>
    ''' Runs after ConvertToInternalTraceFormat_TT3, so when a TREND2 block exists its company,
    ''' customer and job ID win.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_Trend2(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomTrendBlock2 Is Nothing Then Return True
        If CustomTrendBlock2.BlockID Is Nothing Then Return True

        Trace.Header.Company = CustomTrendBlock2.CompanyName
        Trace.Header.Customer = CustomTrendBlock2.CustomerName
        Trace.Header.JobID = CustomTrendBlock2.JobID

    End Function

    ''' <summary>
    ''' Copies the span attenuation limit only when a TREND3 block was parsed.
    ''' </summary>
    Private Function ConvertToInternalTraceFormat_Trend3(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomTrendBlock3 Is Nothing Then Return True
        If CustomTrendBlock3.BlockID Is Nothing Then Return True

        Trace.TrendData.SpanAttenuationThresholdEnabled = CustomTrendBlock3.SpanAttenuationThresholdEnabled
        Trace.TrendData.SpanAttenuationThreshold = CustomTrendBlock3.SpanAttenuationThreshold

    End Function

#End Region

#Region "Convert TO"

    ''' <summary>
    ''' Copies trace values back into the block objects ready for Save, stopping at the first step
    ''' that returns False. Every step shown returns True when it completes, so failures arrive as
    ''' exceptions. Supplier parameters, data points and the TTI date block are not touched, so Save
    ''' writes their loaded contents.
    ''' </summary>
    Public Function ConvertFromInternalTraceFormat(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        ' Save writes to this path.
        Me.FilePath = Trace.FilePath

        If Not ConvertFromInternalTraceFormat_GenParams(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_FxdParams(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_KeyEvents(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_TT2(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_TT3(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_TT4(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_ScopeImage(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_ScopeImage2(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_LTSFile(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_TrendFile(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_Trend2(Trace, FirstErrorMessage) Then
            Return False
        End If

        If Not ConvertFromInternalTraceFormat_Trend3(Trace, FirstErrorMessage) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Without a header nothing is copied. Fiber type and wavelength are not written back, so the
    ''' loaded values stay.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_GenParams(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Trace.Header Is Nothing Then
            Return True
        End If

        GeneralParamsBlock.CableID = Trace.Header.CableID
        GeneralParamsBlock.FiberID = Trace.Header.FiberID
        GeneralParamsBlock.OriginatingLocation = Trace.Header.LocationFrom
        GeneralParamsBlock.TerminatingLocation = Trace.Header.LocationTo
        GeneralParamsBlock.CableCode = Trace.Header.CableType
        ' Inverse of the ÷1000 applied on loading: 2.5 → 2500, rounded by CInt.
        GeneralParamsBlock.UserOffset = CInt(Trace.UserOffset * 1000)
        GeneralParamsBlock.Operator_ = Trace.Header.OperatorName
        GeneralParamsBlock.Comment = Trace.Header.Notes

        Return (True)

    End Function

    Private Function ConvertFromInternalTraceFormat_FxdParams(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Try
            ' Text that does not parse leaves both fields at their loaded values. Otherwise
            ' GroupIndex is the inverse of the ÷100000 in FixedParamsBlock.Parse: 1.4682 → 146820.
            FixedParamsBlock.IOR = Double.Parse(Trace.IOR)
            FixedParamsBlock.GroupIndex = CInt(FixedParamsBlock.IOR * 100000)
        Catch ex As Exception

        End Try
        FixedParamsBlock.DistanceUnit = Trace.DistanceUnit
        ' Inverses of the loading scale: splice loss 0.2 → 200 and reflectance -40 → 40000.
        ' CUShort throws for any result outside 0 to 65535, and nothing here catches it.
        FixedParamsBlock.LossThresh = CUShort((Trace.Thresholds.SpliceLoss.Value * 1000))
        FixedParamsBlock.ReflThresh = CUShort((Trace.Thresholds.Reflectance.Value * -1000))
        ' Stored ×100 because FixedParamsBlock.Parse multiplies by 10 and the conversion on
        ' loading divides by 1000: 3.0 → 300 here, read back as 3000 and shown as 3.0.
        FixedParamsBlock.EOFThresh = CUShort((Trace.Thresholds.EOF.Value * 100))

        Return (True)

    End Function

    ''' <summary>
    ''' Rebuilds the key events from the trace's non-span events in collection order, numbering them
    ''' from 1 and encoding their flags as two code letters. Index, distance, loss, reflectance,
    ''' two-point loss and slope are written back. Marker locations are zeroed and the comment
    ''' emptied.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_KeyEvents(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Dim all As Integer = 0, i As Object

        ' Spans are left out because only real events are stored in the file.
        For Each ev As OTDR_Event_Class In Trace.Events.Collection
            If Not ev.Flags.Span Then
                all += 1
            End If
        Next
        ' With no real events the array becomes empty and NumberOfEvents becomes 0.
        ReDim Preserve KeyEventsBlock.Events(all - 1)
        KeyEventsBlock.NumberOfEvents = CShort(all)

        i = 0
        For Each ev As OTDR_Event_Class In Trace.Events.Collection

            If ev.Flags.Span = True Then
                Continue For
            End If

            ' tti_event refers to the object just stored, so filling it fills the array entry.
            KeyEventsBlock.Events(i) = New TelcordiaKeyEventsBlock.TelcordiaKeyEvent

            Dim tti_event As TelcordiaKeyEventsBlock.TelcordiaKeyEvent = KeyEventsBlock.Events(i)

            Dim ev_code(6) As Char

            ' First-letter precedence: reflective and saturated give 2, then macro 3, then
            ' reflective 1, else 0. This is the reverse of the mapping in
            ' ConvertToInternalTraceFormat_KeyEvents.
            If (ev.Flags.Reflective = True) And (ev.Flags.Saturated = True) Then
                ev_code(0) = "2"
            ElseIf ev.Flags.Macro = True Then
                ev_code(0) = "3"
            ElseIf ev.Flags.Reflective = True Then
                ev_code(0) = "1"
            Else
                ev_code(0) = "0"
            End If

            ' Second-letter precedence is E, R, A, L, P, Q, with F when no flag is set.
            If ev.Flags.EOF = True Then
                ev_code(1) = "E"
            ElseIf ev.Flags.Receive = True Then
                ev_code(1) = "R"
            ElseIf ev.Flags.Launch = True Then
                ev_code(1) = "A"
            ElseIf ev.Flags.TTI_Link = True Then
                ev_code(1) = "L"
            ElseIf ev.Flags.PON_3_6_9 = True Then
                ev_code(1) = "P"
            ElseIf ev.Flags.PON_2_5_8 = True Then
                ev_code(1) = "Q"
            Else
                ev_code(1) = "F"
            End If
            ev_code(2) = "9"
            ev_code(3) = "9"
            ev_code(4) = "9"
            ev_code(5) = "9"


            ' i is an Object counter, so this sum and the array index are evaluated at run time.
            tti_event.EventNumber = i + 1
            tti_event.EventPropagationTime = ev.PropagationTime
            ' Values go back to thousandths: 0.35 dB/km → 350, loss 0.5 → 500. CShort throws
            ' beyond ±32767, i.e. beyond 32.767 in the trace's units.
            tti_event.AttenuationCoefficientLeadInFiber = CShort(ev.dBPerKilometer * 1000)
            tti_event.EventLoss = CShort(ev.Loss * 1000.0#)
            tti_event.EventReflectance = CInt(ev.Reflectance * 1000.0#)
            tti_event.EventCode(0) = ev_code(0)
            tti_event.EventCode(1) = ev_code(1)
            tti_event.EventCode(2) = ev_code(2)
            tti_event.EventCode(3) = ev_code(3)
            tti_event.EventCode(4) = ev_code(4)
            tti_event.EventCode(5) = ev_code(5)
            tti_event.LossMeasurementTechnique(0) = "L"
            tti_event.LossMeasurementTechnique(1) = "S"
            tti_event.MarkerLocations(0) = 0
            tti_event.MarkerLocations(1) = 0
            tti_event.MarkerLocations(2) = 0
            tti_event.MarkerLocations(3) = 0
            tti_event.MarkerLocations(4) = 0
            tti_event.Comment = ""
            tti_event.dBPerKm = CShort(ev.dBPerKilometer * 1000)
            ' Distance is stored as km × 1000, and the point index is taken from the event's
            ' Index.
            tti_event.DistanceInKmX1000 = CInt(ev.DistanceInKilometers * 1000)
            tti_event.DataPointIndex = ev.Index

            tti_event.TwoPointLoss = CShort(ev.TwoPoint * 1000)

            i += 1

        Next

        ' ORL and link loss go back to thousandths: 45 → 45000 and 2.5 → 2500.
        KeyEventsBlock.OpticalReturnLoss = CUShort(Trace.Link.ORL * 1000)
        KeyEventsBlock.LinkLoss = CInt(Trace.Link.Loss * 1000)

        Return (True)

    End Function

    ''' <summary>
    ''' Skipped when the trace has no header, even though the thresholds are not header fields.
    ''' Inverse scaling: 1.5 → 1500 and 27.5 → 275, implicitly converted to UShort.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_TT2(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Trace.Header Is Nothing Then
            Return True
        End If

        Custom2Block.LinkThresh = Trace.Thresholds.LinkLoss.Value * 1000
        Custom2Block.ORLThresh = Trace.Thresholds.SystemORL.Value * 10

        Return (True)

    End Function

    ''' <summary>
    ''' Skipped without a header; empty text still gives a valid TT3 block on Pack.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_TT3(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Trace.Header Is Nothing Then
            Return True
        End If

        Custom3Block.JobID = Trace.Header.JobID
        Custom3Block.Customer = Trace.Header.Customer
        Custom3Block.Company = Trace.Header.Company

        Return (True)

    End Function

    ''' <summary>
    ''' Launch and receive indexes are reset to 0 and then set from flagged events; if several carry
    ''' a flag, the last in collection order wins.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_TT4(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        Custom4Block.CursorAIndex = Trace.CursorAIndex
        Custom4Block.CursorBIndex = Trace.CursorBIndex

        For i As Integer = 0 To 7

            Custom4Block.SpliceOffsets(i) = Trace.SpliceOffset(i)

        Next i

        Custom4Block.ActiveCursor = Trace.ActiveCursor
        Custom4Block.Zoom = Trace.Zoom
        Custom4Block.ZoomY = Trace.ZoomY

        Custom4Block.LaunchIndex = 0
        For Each ev As OTDR_Event_Class In Trace.Events.Collection

            If ev.Flags.Launch = True Then
                Custom4Block.LaunchIndex = ev.SpanEndIndex
            End If

        Next

        Custom4Block.ReceiveIndex = 0
        For Each ev As OTDR_Event_Class In Trace.Events.Collection

            If ev.Flags.Receive = True Then
                Custom4Block.ReceiveIndex = ev.SpanBeginIndex
            End If

        Next

        Return (True)

    End Function

    ''' <summary>
    ''' Setting ImageRaw to Nothing makes TelcordiaCustomScopeImageBlock.Pack clear Data, which
    ''' drops the block from the saved file.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_ScopeImage(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Trace.ScopeImage Is Nothing Then

            CustomScopeImageBlock.ImageRaw = Nothing

        Else

            CustomScopeImageBlock.ImageRaw = Trace.ScopeImage.ToByteArray

        End If

        Return (True)

    End Function

    Private Function ConvertFromInternalTraceFormat_ScopeImage2(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Trace.ScopeImage2 Is Nothing Then

            CustomScopeImageBlock2.ImageRaw = Nothing

        Else

            CustomScopeImageBlock2.ImageRaw = Trace.ScopeImage2.ToByteArray

        End If

        Return (True)

    End Function

    ''' <summary>
    ''' A new block replaces the field, so the loaded RevisionNumber is lost and becomes 0. With no
    ''' LTS file only LTSFile is cleared, and Pack then leaves Data as loaded.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_LTSFile(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If Trace.LTSFile Is Nothing Then

            CustomLTSBlock.LTSFile = Nothing

        Else

            CustomLTSBlock = New TelcordiaCustomLTSBlock(Trace.LTSFile.raw)

        End If

        Return (True)

    End Function

    ''' <summary>
    ''' For a non-trend trace the text fields are blanked, but the flags and limits keep their
    ''' loaded values.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_TrendFile(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomTrendBlock Is Nothing Then Return True
        If Trace.TrendData.TrendFile = False Then
            CustomTrendBlock.CalibrationDate = ""
            CustomTrendBlock.ModelNumber = ""
            CustomTrendBlock.SerialNumber = ""
            CustomTrendBlock.TestStandard = ""
            CustomTrendBlock.VersionNumber = ""
        Else
            CustomTrendBlock.CalibrationDate = Trace.TrendData.CalibrationDate
            CustomTrendBlock.ModelNumber = Trace.TrendData.ModelNumber
            CustomTrendBlock.SerialNumber = Trace.TrendData.SerialNumber
            CustomTrendBlock.TestStandard = Trace.TrendData.TestStandard
            CustomTrendBlock.VersionNumber = Trace.TrendData.VersionNumber
            CustomTrendBlock.LinkLossEnabled = Trace.TrendData.LinkLossEnabled
            CustomTrendBlock.SpliceLossEnabled = Trace.TrendData.SpliceLossEnabled
            CustomTrendBlock.ConnectorLossEnabled = Trace.TrendData.ConnectorLossEnabled
            CustomTrendBlock.SystemORLEnabled = Trace.TrendData.SystemORLEnabled
            CustomTrendBlock.LengthEnabled = Trace.TrendData.LengthEnabled
            CustomTrendBlock.AttenuationEnabled = Trace.TrendData.AttenuationEnabled
            CustomTrendBlock.LinkLossMax = Trace.TrendData.LinkLossMax
            CustomTrendBlock.SpliceLossMax = Trace.TrendData.SpliceLossMax
            CustomTrendBlock.ConnectorLossMax = Trace.TrendData.ConnectorLossMax
            CustomTrendBlock.SystemORLMax = Trace.TrendData.SystemORLMax
            CustomTrendBlock.LengthMax = Trace.TrendData.LengthMax
            CustomTrendBlock.AttenuationMax = Trace.TrendData.AttenuationMax

            ' Overwrites the text set a few lines above with the current standard's name or with
            ' the manual-limits text.
            If Not Trace.TestStandard Is Nothing Then
                CustomTrendBlock.TestStandard = Trace.TestStandard.Name
            Else
                CustomTrendBlock.TestStandard = My.Resources.str_Manual_Limits
            End If
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' A non-trend trace blanks all four texts including LongFilename, while a trend trace keeps
    ''' the loaded LongFilename.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_Trend2(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomTrendBlock2 Is Nothing Then Return True
        If Trace.TrendData.TrendFile = False Then
            CustomTrendBlock2.LongFilename = ""
            CustomTrendBlock2.CompanyName = ""
            CustomTrendBlock2.CustomerName = ""
            CustomTrendBlock2.JobID = ""
        Else
            CustomTrendBlock2.CompanyName = Trace.Header.Company
            CustomTrendBlock2.CustomerName = Trace.Header.Customer
            CustomTrendBlock2.JobID = Trace.Header.JobID
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Nothing assigned to a Single gives 0.
    ''' </summary>
    Private Function ConvertFromInternalTraceFormat_Trend3(ByRef Trace As OTDR_Trace_Class, ByRef FirstErrorMessage As String) As Boolean

        If CustomTrendBlock3 Is Nothing Then Return True
        If Trace.TrendData.TrendFile = False Then
            CustomTrendBlock3.SpanAttenuationThresholdEnabled = False
            CustomTrendBlock3.SpanAttenuationThreshold = Nothing
        Else
            CustomTrendBlock3.SpanAttenuationThresholdEnabled = Trace.TrendData.SpanAttenuationThresholdEnabled
            CustomTrendBlock3.SpanAttenuationThreshold = Trace.TrendData.SpanAttenuationThreshold
        End If

        Return (True)

    End Function

#End Region

    ''' <summary>
    ''' Returns the last key event that either has E as its second code letter in any case, or has
    ''' first letter 1 or 0 with reflectance 0. And binds tighter than Or, and all operands are
    ''' evaluated. Returns Nothing when none matches. Example: events coded "0F" with reflectance 0
    ''' and then "1E" both match, and "1E" is returned because it comes last.
    ''' </summary>
    Public Function GetLinkEvent() As TelcordiaKeyEventsBlock.TelcordiaKeyEvent

        Dim ev As TelcordiaKeyEventsBlock.TelcordiaKeyEvent = Nothing

        For i As Integer = 0 To KeyEventsBlock.Events.Length - 1

            If Char.ToUpper(KeyEventsBlock.Events(i).EventCode(1)) = "E" Or (KeyEventsBlock.Events(i).EventCode(0) = "1" Or KeyEventsBlock.Events(i).EventCode(0) = "0") And KeyEventsBlock.Events(i).EventReflectance = 0 Then
                ev = KeyEventsBlock.Events(i)
            End If
        Next i

        Return (ev)

    End Function

    ''' <summary>
    ''' Reads bytes as characters one to one, each byte value becoming the character with that code,
    ''' up to a zero byte, and leaves Index just past the terminator. Example: "Map" then 0 at
    ''' offset 0 returns "Map" with Index 4. A string without a terminator runs off the array and
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function Parse_ReadString(ByRef Data() As Byte, ByRef Index As Integer) As String

        Dim s As String = ""
        Dim c As Char

        Do

            c = ChrW(Data(Index))
            Index += 1
            If c = ChrW(0) Then

                Exit Do

            End If
            s = s & c

        Loop

        Return s

    End Function

    ''' <summary>
    ''' Compares Match byte by byte. On success it also steps over one more byte without checking
    ''' it, the name's terminator, so "GenParams" leaves Index at 10, ready for the first field. On
    ''' a mismatch it returns False at once, with Index just past the differing byte.
    ''' </summary>
    Private Shared Function Parse_MatchString(ByRef data() As Byte, ByRef Index As Integer, ByVal Match As String) As Boolean

        Dim i As Integer
        Dim c1 As Char
        Dim c2 As Char

        For i = 0 To (Match.Length - 1)

            c1 = ChrW(data(Index))
            Index = Index + 1
            c2 = Match(i)
            If Not c1 = c2 Then

                Return False

            End If

        Next i

        Index = Index + 1

        Return True

    End Function

    ''' <summary>
    ''' One byte as one character; used for fixed two-letter fields such as DistanceUnit and
    ''' LanguageCode.
    ''' </summary>
    Private Shared Function Parse_ReadCharacter(ByRef Data() As Byte, ByRef Index As Integer) As Char

        Dim c As Char

        c = ChrW(Data(Index))
        Index = Index + 1
        Return c

    End Function

    ''' <summary>
    ''' Little-endian signed 16-bit value. Bytes 34 12 hex give 4660, and FE FF give -2, because the
    ''' shift happens in Short without an overflow check.
    ''' </summary>
    Private Shared Function Parse_ReadInt16(ByRef Data() As Byte, ByRef Index As Integer) As Short

        Dim i As Integer

        i = CShort(Data(Index + 1)) << 8 Or Data(Index)
        Index = Index + 2
        Return CShort(i)

    End Function

    ''' <summary>
    ''' Same little-endian order, built in Integer so the result stays within 0 to 65535.
    ''' </summary>
    Private Shared Function Parse_ReadUInt16(ByRef Data() As Byte, ByRef Index As Integer) As UShort

        Dim i As Integer

        i = CInt(Data(Index + 1)) << 8 Or Data(Index)
        Index = Index + 2
        Return CUShort(i)

    End Function

    ''' <summary>
    ''' Little-endian 32-bit value. Shifts do not check overflow, so a top byte of 80 hex or more
    ''' yields a negative value. Example: 10 27 00 00 hex → 10000.
    ''' </summary>
    Private Shared Function Parse_ReadInt32(ByRef Data() As Byte, ByRef Index As Integer) As Integer

        Dim i As Integer

        i = (((CInt(Data(Index + 3)) << 8 Or Data(Index + 2)) << 8 Or Data(Index + 1)) << 8 Or Data(Index))
        Index = Index + 4
        Return i

    End Function

    ''' <summary>
    ''' The signed value is masked with a Long, so negative results become their unsigned
    ''' equivalent: FF FF FF FF hex is -1 as an Integer and returns 4294967295.
    ''' </summary>
    Private Shared Function Parse_ReadUInt32(ByRef Data() As Byte, ByRef Index As Integer) As UInteger

        Dim i As Integer

        i = (((CInt(Data(Index + 3)) << 8 Or Data(Index + 2)) << 8 Or Data(Index + 1)) << 8 Or Data(Index))
        Index = Index + 4
        Return CUInt(i And &HFFFFFFFFL)

    End Function

    ''' <summary>
    ''' Any nonzero byte reads as True; the trend Packs write 255 for True and 0 for False.
    ''' </summary>
    Private Shared Function Parse_ReadBool(ByRef data() As Byte, ByRef Index As Integer) As Boolean

        If data(Index) = 0 Then

            Index = Index + 1
            Return False

        Else

            Index = Index + 1
            Return True

        End If

    End Function

    ''' <summary>
    ''' Fills val completely, so the caller sets how many bytes are read by sizing val first.
    ''' </summary>
    Private Shared Sub Parse_ReadByteArray(ByRef val() As Byte, ByRef Data() As Byte, ByRef Index As Integer)

        For i As Integer = 0 To val.Length - 1

            val(i) = Data(Index)
            Index = Index + 1

        Next i

    End Sub

    ''' <summary>
    ''' Writes one byte per character and a zero terminator, so callers size their blocks with
    ''' Length + 1 per string. Convert.ToByte throws OverflowException for a character above U+00FF.
    ''' </summary>
    Public Shared Sub Pack_WriteString(ByVal s As String, ByRef Data() As Byte, ByRef Index As Integer)

        Dim i As Integer

        For i = 0 To s.Length - 1

            Data(Index) = Convert.ToByte(s(i))
            Index = Index + 1

        Next i

        Data(Index) = 0
        Index = Index + 1

    End Sub

    Private Shared Sub Pack_WriteCharacter(ByVal c As Char, ByRef Data() As Byte, ByRef Index As Integer)

        Data(Index) = Convert.ToByte(c)
        Index = Index + 1

    End Sub

    ''' <summary>
    ''' Low byte first, matching Parse_ReadInt16: -2 is written as FE FF hex.
    ''' </summary>
    Private Shared Sub Pack_WriteInt16(ByVal val As Short, ByRef Data() As Byte, ByRef Index As Integer)

        Data(Index) = Convert.ToByte(val And 255)
        Index = Index + 1
        Data(Index) = Convert.ToByte((val >> 8) And 255)
        Index = Index + 1

    End Sub

    Private Shared Sub Pack_WriteUInt16(ByVal val As UShort, ByRef Data() As Byte, ByRef Index As Integer)

        Data(Index) = Convert.ToByte(val And 255)
        Index = Index + 1
        Data(Index) = Convert.ToByte((val >> 8) And 255)
        Index = Index + 1

    End Sub

    ''' <summary>
    ''' Low byte first across four bytes, matching Parse_ReadInt32.
    ''' </summary>
    Private Shared Sub Pack_WriteInt32(ByVal val As Integer, ByRef Data() As Byte, ByRef Index As Integer)

        Data(Index) = Convert.ToByte((val) And 255)
        Index = Index + 1
        Data(Index) = Convert.ToByte((((val >> 8) And 255)))
        Index = Index + 1
        Data(Index) = Convert.ToByte(((val >> 16) And 255))
        Index = Index + 1
        Data(Index) = Convert.ToByte(((val >> 24) And 255))
        Index = Index + 1

    End Sub

    ''' <summary>
    ''' Takes an Integer, so callers convert with CInt; the bytes are the same as those
    ''' Pack_WriteInt32 writes.
    ''' </summary>
    Private Shared Sub Pack_WriteUInt32(ByVal val As Integer, ByRef Data() As Byte, ByRef Index As Integer)

        Data(Index) = Convert.ToByte(val And 255)
        Index = Index + 1
        Data(Index) = Convert.ToByte((val >> 8 And 255))
        Index = Index + 1
        Data(Index) = Convert.ToByte((val >> 16) And 255)
        Index = Index + 1
        Data(Index) = Convert.ToByte((val >> 24) And 255)
        Index = Index + 1

    End Sub

    Private Shared Sub Pack_WriteByteArray(ByRef val() As Byte, ByRef Data() As Byte, ByRef Index As Integer)

        For i As Integer = 0 To val.Length - 1

            Data(Index) = val(i)
            Index = Index + 1

        Next i

    End Sub

    Private Shared Sub Pack_WriteByte(ByVal val As Byte, ByRef Data() As Byte, ByRef Index As Integer)

        Data(Index) = val
        Index = Index + 1

    End Sub

    ''' <summary>
    ''' Maps an out-of-band stored wavelength to nanometres as text. Values from 3825 to 3912 are
    ''' scaled by ×4 / 10 + 0.2, so 3875 gives "1550.2". Values from 15000 to 16000 are divided by
    ''' 10, so 15500 gives "1550". Any other value gives an empty string, which makes the CShort in
    ''' TelcordiaGeneralParamsBlock.Parse throw and that Parse return False.
    ''' </summary>
    Private Shared Function CheckDWDMWavelength(ByVal wavelength As Short) As String

        Dim dbltemp As Double
        Select Case wavelength
            Case 3825 To 3912
                ' itu grid (200 GHz)
                dbltemp = (wavelength * 4) / 10.0# + 0.2
                Return dbltemp.ToString
            Case 15000 To 16000
                ' cwdm
                dbltemp = wavelength / 10.0#
                Return dbltemp.ToString
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' The Map block is the directory at the start of the file. It holds its own name, revision and
    ''' length, then a block count at offset 10 that includes the Map itself, then one entry per
    ''' block: a null-terminated name, a 2-byte revision and a 4-byte length. Blocks follow the Map
    ''' in directory order, so each block's offset is the sum of the lengths before it.
    ''' </summary>
    Public Class TelcordiaMapBlock

        ''' <summary>
        ''' Gives Parse access to the file's Data and to the sibling blocks it fills.
        ''' </summary>
        Public Parent As Telcordia_SR4731_File
        Public Data() As Byte
        Public RevisionNumber As UShort
        ''' <summary>
        ''' Counts the Map entry too; Pack starts it at 1.
        ''' </summary>
        Public NumberOfBlocks As Short

        Public Sub New(ByVal p As Telcordia_SR4731_File)

            Me.Parent = p

        End Sub

        ''' <summary>
        ''' Same walk as Parse, but it only fills GenParams and FxdParams, for use on the partial
        ''' Data read by LoadForFileList; all other entries are stepped over.
        ''' </summary>
        Public Sub ParseForFileList()

            Dim index As Integer = 0
            Dim DataIndex As Integer = 0
            Dim str As String
            Dim rev As UShort
            Dim length As Integer

            ' Offset 10 follows the name (4 bytes), the revision (2) and the length (4).
            NumberOfBlocks = Telcordia_SR4731_File.Parse_ReadInt16(Data, 10)

            For i As Integer = 0 To NumberOfBlocks - 1

                str = Telcordia_SR4731_File.Parse_ReadString(Data, index)
                rev = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
                length = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                ' The first entry read is the Map's own header, so after it the 2-byte block count
                ' is skipped to reach the first real entry.
                If i = 0 Then
                    index += 2
                End If
                If str = "Map" Then
                    Me.RevisionNumber = rev
                ElseIf str = "GenParams" Then
                    Me.Parent.GeneralParamsBlock.RevisionNumber = rev
                    Me.Parent.GeneralParamsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "FxdParams" Then
                    Me.Parent.FixedParamsBlock.RevisionNumber = rev
                    Me.Parent.FixedParamsBlock.Data = ReadBlockData(DataIndex, length)
                End If

                ' DataIndex advances for every entry, known or not, so unknown blocks do not shift
                ' the ones after them.
                DataIndex += length

            Next

        End Sub

        ''' <summary>
        ''' Reads the directory and gives each recognised block a copy of its bytes and its
        ''' revision. The first entry covers the Map itself, so DataIndex starts at 0 and the first
        ''' real block begins at the Map's length. Example: Map length 60 and GenParams length 100
        ''' put GenParams at 60 to 159 and the next block at 160. Unknown names are skipped, and a
        ''' name listed twice leaves the later slice in place.
        ''' </summary>
        Public Sub Parse()

            Dim index As Integer = 0
            Dim DataIndex As Integer = 0
            Dim str As String
            Dim rev As UShort
            Dim length As Integer

            NumberOfBlocks = Telcordia_SR4731_File.Parse_ReadInt16(Data, 10)

            For i As Integer = 0 To NumberOfBlocks - 1

                str = Telcordia_SR4731_File.Parse_ReadString(Data, index)
                rev = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
                length = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                If i = 0 Then
                    index += 2
                End If
                If str = "Map" Then
                    Me.RevisionNumber = rev
                ElseIf str = "GenParams" Then
                    Me.Parent.GeneralParamsBlock.RevisionNumber = rev
                    Me.Parent.GeneralParamsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "SupParams" Then
                    Me.Parent.SupplierParamsBlock.RevisionNumber = rev
                    Me.Parent.SupplierParamsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "FxdParams" Then
                    Me.Parent.FixedParamsBlock.RevisionNumber = rev
                    Me.Parent.FixedParamsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "KeyEvents" Then
                    Me.Parent.KeyEventsBlock.RevisionNumber = rev
                    Me.Parent.KeyEventsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "LnkParams" Then
                    Me.Parent.LinkParamsBlock.RevisionNumber = rev
                    Me.Parent.LinkParamsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "DataPts" Then
                    Me.Parent.DataPointsBlock.RevisionNumber = rev
                    Me.Parent.DataPointsBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TTI" Then
                    Me.Parent.CustomBlock.RevisionNumber = rev
                    Me.Parent.CustomBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TT2" Then
                    Me.Parent.Custom2Block.RevisionNumber = rev
                    Me.Parent.Custom2Block.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TT3" Then
                    Me.Parent.Custom3Block.RevisionNumber = rev
                    Me.Parent.Custom3Block.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TT4" Then
                    Me.Parent.Custom4Block.RevisionNumber = rev
                    Me.Parent.Custom4Block.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TTI_SCOPE" Then
                    Me.Parent.CustomScopeImageBlock.RevisionNumber = rev
                    Me.Parent.CustomScopeImageBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TTI_SCOPE2" Then
                    Me.Parent.CustomScopeImageBlock2.RevisionNumber = rev
                    Me.Parent.CustomScopeImageBlock2.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TTI_LTS" Then
                    Me.Parent.CustomLTSBlock.RevisionNumber = rev
                    Me.Parent.CustomLTSBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TREND" Then
                    Me.Parent.CustomTrendBlock.RevisionNumber = rev
                    Me.Parent.CustomTrendBlock.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TREND2" Then
                    Me.Parent.CustomTrendBlock2.RevisionNumber = rev
                    Me.Parent.CustomTrendBlock2.Data = ReadBlockData(DataIndex, length)
                ElseIf str = "TREND3" Then
                    Me.Parent.CustomTrendBlock3.RevisionNumber = rev
                    Me.Parent.CustomTrendBlock3.Data = ReadBlockData(DataIndex, length)
                End If

                DataIndex += length

            Next

        End Sub

        ''' <summary>
        ''' Copies length bytes, starting at DataIndex, from the file's Data into a new array. The
        ''' sum is checked in Long so a huge length cannot wrap around. A negative or out-of-range
        ''' slice throws InvalidDataException, and a length of 0 returns an empty array.
        ''' </summary>
        Private Function ReadBlockData(ByVal DataIndex As Integer, ByVal length As Integer) As Byte()

            If length < 0 OrElse DataIndex < 0 OrElse CLng(DataIndex) + CLng(length) > Me.Parent.Data.Length Then
                Throw New InvalidDataException("Block length exceeds file size.")
            End If

            Dim block(length - 1) As Byte
            Array.Copy(Me.Parent.Data, DataIndex, block, 0, length)
            Return block

        End Function

        ''' <summary>
        ''' Rebuilds the directory from the sibling blocks' current Data. Only blocks with Data are
        ''' listed, in the same fixed order Save copies them. The size is 2 for the count, the name
        ''' plus terminator for each block, and 6 per block for revision and length. Example: Map,
        ''' GenParams, SupParams and FxdParams give 2 + 4 + 10 + 10 + 10 + 24 = 60.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            Me.NumberOfBlocks = 1
            TotalLength += 2
            TotalLength += ("Map".Length + 1)
            If Not Me.Parent.GeneralParamsBlock.Data Is Nothing Then
                TotalLength += ("GenParams".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.SupplierParamsBlock.Data Is Nothing Then
                TotalLength += ("SupParams".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.FixedParamsBlock.Data Is Nothing Then
                TotalLength += ("FxdParams".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.KeyEventsBlock.Data Is Nothing Then
                TotalLength += ("KeyEvents".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.LinkParamsBlock.Data Is Nothing Then
                TotalLength += ("LnkParams".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.DataPointsBlock.Data Is Nothing Then
                TotalLength += ("DataPts".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomBlock.Data Is Nothing Then
                TotalLength += ("TTI".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.Custom2Block.Data Is Nothing Then
                TotalLength += ("TT2".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.Custom3Block.Data Is Nothing Then
                TotalLength += ("TT3".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.Custom4Block.Data Is Nothing Then
                TotalLength += ("TT4".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomScopeImageBlock.Data Is Nothing Then
                TotalLength += ("TTI_SCOPE".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomScopeImageBlock2.Data Is Nothing Then
                TotalLength += ("TTI_SCOPE2".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomLTSBlock.Data Is Nothing Then
                TotalLength += ("TTI_LTS".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomTrendBlock.Data Is Nothing Then
                TotalLength += ("TREND".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomTrendBlock2.Data Is Nothing Then
                TotalLength += ("TREND2".Length + 1)
                Me.NumberOfBlocks += 1
            End If
            If Not Me.Parent.CustomTrendBlock3.Data Is Nothing Then
                TotalLength += ("TREND3".Length + 1)
                Me.NumberOfBlocks += 1
            End If

            TotalLength += (6 * Me.NumberOfBlocks)

            'prepare the data block and write to the data block
            Array.Clear(Data, 0, Data.Length)
            ReDim Preserve Me.Data(TotalLength - 1)
            Telcordia_SR4731_File.Pack_WriteString("Map", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(Me.RevisionNumber, Me.Data, DataIndex)
            ' This is the Map's own length field, which both loaders read at offset 6.
            Telcordia_SR4731_File.Pack_WriteInt32(TotalLength, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(Me.NumberOfBlocks, Me.Data, DataIndex)
            If Not Me.Parent.GeneralParamsBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("GenParams", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.GeneralParamsBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.GeneralParamsBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.SupplierParamsBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("SupParams", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.SupplierParamsBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.SupplierParamsBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.FixedParamsBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("FxdParams", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.FixedParamsBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.FixedParamsBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.KeyEventsBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("KeyEvents", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.KeyEventsBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.KeyEventsBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.LinkParamsBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("LnkParams", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.LinkParamsBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.LinkParamsBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.DataPointsBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("DataPts", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.DataPointsBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.DataPointsBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TTI", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.Custom2Block.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TT2", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.Custom2Block.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.Custom2Block.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.Custom3Block.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TT3", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.Custom3Block.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.Custom3Block.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.Custom4Block.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TT4", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.Custom4Block.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.Custom4Block.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomScopeImageBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TTI_SCOPE", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomScopeImageBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomScopeImageBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomScopeImageBlock2.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TTI_SCOPE2", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomScopeImageBlock2.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomScopeImageBlock2.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomLTSBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TTI_LTS", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomLTSBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomLTSBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomTrendBlock.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TREND", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomTrendBlock.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomTrendBlock.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomTrendBlock2.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TREND2", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomTrendBlock2.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomTrendBlock2.Data.Length, Me.Data, DataIndex)
            End If
            If Not Me.Parent.CustomTrendBlock3.Data Is Nothing Then
                Telcordia_SR4731_File.Pack_WriteString("TREND3", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt16(Me.Parent.CustomTrendBlock3.RevisionNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Parent.CustomTrendBlock3.Data.Length, Me.Data, DataIndex)
            End If

        End Sub

    End Class

    ''' <summary>
    ''' General parameters block: cable and fiber identification, fiber type, nominal wavelength,
    ''' locations, user offset, operator and comment, stored in the order Parse reads them.
    ''' </summary>
    Public Class TelcordiaGeneralParamsBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public LanguageCode As String
        Public CableID As String
        Public FiberID As String
        Public FiberType As Int16
        Public NominalWavelength As Int16
        Public OriginatingLocation As String
        Public TerminatingLocation As String
        Public CableCode As String
        Public CurrentDataFlag As String
        Public UserOffset As Int32
        Public UserOffsetDistance As Int32
        Public Operator_ As String
        Public Comment As String

        ''' <summary>
        ''' Reads the fields in stored order after checking the block name. Text fields are
        ''' null-terminated, and the two flag fields are exactly two characters each.
        ''' </summary>
        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "GenParams") Then

                Return False

            End If

            Me.LanguageCode = Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)
            Me.LanguageCode = Me.LanguageCode & Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)
            Me.CableID = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.FiberID = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.FiberType = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            Me.NominalWavelength = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            Me.OriginatingLocation = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.TerminatingLocation = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.CableCode = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.CurrentDataFlag = Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)
            Me.CurrentDataFlag = Me.CurrentDataFlag & Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)
            Me.UserOffset = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.UserOffsetDistance = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.Operator_ = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.Comment = Telcordia_SR4731_File.Parse_ReadString(Data, index)

            ' Only a positive wavelength outside 850 to 1650 is remapped: 1310 and 0 stay
            ' unchanged, while 15500 becomes 1550 through CheckDWDMWavelength and CShort. Text
            ' with a fraction, such as "1550.2", is rounded by CShort to 1550.
            If (Me.NominalWavelength > 0) And ((Me.NominalWavelength < 850) Or (Me.NominalWavelength > 1650)) Then
                Try
                    Me.NominalWavelength = CShort(Telcordia_SR4731_File.CheckDWDMWavelength(Me.NominalWavelength))
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return True

        End Function

        ''' <summary>
        ''' The fixed part is 26 bytes: the name and terminator (10), language (2), fiber type (2),
        ''' wavelength (2), data flag (2) and the two 4-byte offsets (8). Every text field adds its
        ''' length plus 1, so all seven strings must be non-Nothing.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = 26
            TotalLength += (Me.CableID.Length + 1)
            TotalLength += (Me.FiberID.Length + 1)
            TotalLength += (Me.OriginatingLocation.Length + 1)
            TotalLength += (Me.TerminatingLocation.Length + 1)
            TotalLength += (Me.CableCode.Length + 1)
            TotalLength += (Me.Operator_.Length + 1)
            TotalLength += (Me.Comment.Length + 1)

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            If Me.LanguageCode.Length < 2 Then
                ' Short codes are replaced so that both characters written below exist.
                Me.LanguageCode = "EN"
            End If
            If Me.CurrentDataFlag.Length < 2 Then
                Me.CurrentDataFlag = "BC"
            End If

            ' The write order must stay identical to Parse's read order.
            Telcordia_SR4731_File.Pack_WriteString("GenParams", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteCharacter(Me.LanguageCode(0), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteCharacter(Me.LanguageCode(1), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.CableID, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.FiberID, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(Me.FiberType, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(Me.NominalWavelength, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.OriginatingLocation, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.TerminatingLocation, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.CableCode, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteCharacter(Me.CurrentDataFlag(0), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteCharacter(Me.CurrentDataFlag(1), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.UserOffset, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.UserOffsetDistance, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.Operator_, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.Comment, Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' Supplier parameters block: supplier name, model and serial number. Its TTIFile flag selects
    ''' the TTI layout of key events and several distance formulas.
    ''' </summary>
    Public Class TelcordiaSupplierParamsBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public SupName As String
        Public ModelNumber As String
        Public SerialNumber As String
        Public TTIFile As Boolean

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "SupParams") Then

                Return False

            End If

            Me.SupName = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.ModelNumber = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.SerialNumber = Telcordia_SR4731_File.Parse_ReadString(Data, index)

            Me.TTIFile = False
            ' Only the exact name TTI sets the flag; a different letter case or any padding leaves
            ' it False.
            If Me.SupName = "TTI" Then
                Me.TTIFile = True
            End If

            Return True

        End Function

        ''' <summary>
        ''' 10 bytes for the name and terminator, plus each text's length and terminator.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = 10
            TotalLength += (Me.SupName.Length + 1)
            TotalLength += (Me.ModelNumber.Length + 1)
            TotalLength += (Me.SerialNumber.Length + 1)

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("SupParams", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.SupName, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.ModelNumber, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.SerialNumber, Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' Fixed parameters block: time stamp, units, wavelength, pulse width tables, spacing, index of
    ''' refraction, averaging, ranges and thresholds. Only the first entry of each pulse width table
    ''' is used by the rest of the code.
    ''' </summary>
    Public Class TelcordiaFixedParamsBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        ''' <summary>
        ''' Wide enough to hold the unsigned 32-bit value read from the file.
        ''' </summary>
        Public UTC As Int64
        Public DistanceUnit As String
        Public ActualWavelength As Int16
        Public AcquisitionOffset As Int32
        Public AcquisitionOffsetDistance As Int32
        Public TotalPulseWidths As Int16
        Public PulseWidths() As Int16
        Public PulseWidth As Int16
        Public DataSpacings() As Int32
        Public NumDataPoints() As Int32
        ''' <summary>
        ''' Double copy of the first DataSpacings entry; KeyEventsBlock.Parse divides by it to place
        ''' non-TTI events.
        ''' </summary>
        Public DataSpacing As Double
        Public GroupIndex As Int32
        ''' <summary>
        ''' Derived from GroupIndex by Parse, and turned back into GroupIndex by
        ''' ConvertFromInternalTraceFormat_FxdParams.
        ''' </summary>
        Public IOR As Double
        Public BackscatterCoefficient As Int16
        Public NumAverages As Int32
        Public AverageTime As UInt16
        Public AcquisitionRange As Int32
        Public AcquisitionRangeDistance As Int32
        Public FrontPanelOffset As Int32
        Public NoiseFloorLevel As UInt16
        Public NoiseFloorScaleFactor As Int16
        Public PowerOffset As UInt16
        Public LossThresh As UInt16
        Public ReflThresh As UInt16
        Public EOFThresh As UInt16
        Public TraceType As String
        Public WindowCoord1 As Int32
        Public WindowCoord2 As Int32
        Public WindowCoord3 As Int32
        Public WindowCoord4 As Int32

        ''' <summary>
        ''' Reads the fields in stored order after checking the block name. The three pulse tables
        ''' each hold TotalPulseWidths entries. A count of 0 leaves them empty, so reading element 0
        ''' throws and Load reports False.
        ''' </summary>
        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "FxdParams") Then

                Return False

            End If

            Me.UTC = Telcordia_SR4731_File.Parse_ReadUInt32(Data, index)
            ' Two characters, compared elsewhere against values such as "km", "mt", "KF", "FT" and
            ' "MI".
            Me.DistanceUnit = Telcordia_SR4731_File.Parse_ReadCharacter(Data, index) & Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)
            Me.ActualWavelength = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            Me.AcquisitionOffset = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.AcquisitionOffsetDistance = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.TotalPulseWidths = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)

            ReDim Preserve Me.PulseWidths(Me.TotalPulseWidths - 1)
            For i As Integer = 0 To Me.TotalPulseWidths - 1

                Me.PulseWidths(i) = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)

            Next i
            Me.PulseWidth = Me.PulseWidths(0)

            ReDim Preserve Me.DataSpacings(Me.TotalPulseWidths - 1)
            For i As Integer = 0 To Me.TotalPulseWidths - 1

                Me.DataSpacings(i) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)

            Next i
            Me.DataSpacing = Me.DataSpacings(0)

            ReDim Preserve Me.NumDataPoints(Me.TotalPulseWidths - 1)
            For i As Integer = 0 To Me.TotalPulseWidths - 1

                Me.NumDataPoints(i) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)

            Next i
            Me.GroupIndex = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            ' GroupIndex is stored ×100000: 146820 → 1.4682.
            Me.IOR = Me.GroupIndex / 100000.0#
            Me.BackscatterCoefficient = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            Me.NumAverages = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.AverageTime = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.AcquisitionRange = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.AcquisitionRangeDistance = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.FrontPanelOffset = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.NoiseFloorLevel = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.NoiseFloorScaleFactor = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            Me.PowerOffset = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.LossThresh = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.ReflThresh = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Try

                ' A product above 65535 makes CUShort throw, as does a read past the end of the
                ' block, and either case leaves 0. Example: a stored 300 becomes 3000, while a
                ' stored 7000 becomes 70000 and so 0.
                Me.EOFThresh = CUShort(Telcordia_SR4731_File.Parse_ReadUInt16(Data, index) * 10)

            Catch ex As Exception

                'Some Voyager TTI files do not store the EOF Threshold correctly.  In addition, for some files, a NaN is returned, as in an empty Byte.  We'll just set this to 0
                Me.EOFThresh = 0

            End Try
            Me.TraceType = Telcordia_SR4731_File.Parse_ReadString(Data, index)

            ' The window coordinates are optional: if any read fails, all four become 0, including
            ' ones already read.
            Try
                Me.WindowCoord1 = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                Me.WindowCoord2 = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                Me.WindowCoord3 = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                Me.WindowCoord4 = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Catch ex As Exception
                Me.WindowCoord1 = 0
                Me.WindowCoord2 = 0
                Me.WindowCoord3 = 0
                Me.WindowCoord4 = 0
            End Try

            Return True

        End Function

        ''' <summary>
        ''' The fixed part is 80 bytes: the 10-byte name and terminator plus 70 bytes of fixed-width
        ''' fields, including the four window coordinates. Each pulse width adds 10 bytes (2 + 4 + 4
        ''' for width, spacing and point count), and TraceType adds its length plus 1.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength += 80
            TotalLength += (Me.TotalPulseWidths * 10)
            TotalLength += (Me.TraceType.Length + 1)

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("FxdParams", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.UTC), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteCharacter(Me.DistanceUnit(0), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteCharacter(Me.DistanceUnit(1), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(CShort(Me.ActualWavelength), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.AcquisitionOffset, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.AcquisitionOffsetDistance, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(Me.TotalPulseWidths, Me.Data, DataIndex)

            For i As Integer = 0 To Me.TotalPulseWidths - 1

                Telcordia_SR4731_File.Pack_WriteInt16(Me.PulseWidths(i), Me.Data, DataIndex)

            Next

            For i As Integer = 0 To Me.TotalPulseWidths - 1

                Telcordia_SR4731_File.Pack_WriteInt32(Me.DataSpacings(i), Me.Data, DataIndex)

            Next

            For i As Integer = 0 To Me.TotalPulseWidths - 1

                Telcordia_SR4731_File.Pack_WriteInt32(Me.NumDataPoints(i), Me.Data, DataIndex)

            Next

            Telcordia_SR4731_File.Pack_WriteInt32(Me.GroupIndex, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(Me.BackscatterCoefficient, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.NumAverages, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.AverageTime), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.AcquisitionRange, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.AcquisitionRangeDistance, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.FrontPanelOffset, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.NoiseFloorLevel), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(CShort(Me.NoiseFloorScaleFactor), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.PowerOffset), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.LossThresh), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.ReflThresh), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.EOFThresh), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.TraceType, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.WindowCoord1, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.WindowCoord2, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.WindowCoord3, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.WindowCoord4, Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' Key events block: a count, one record per event, then link loss, ORL and their marker
    ''' positions. The tail of each record differs by supplier. TTI files carry pass/fail, two-point
    ''' loss, slope, point index and distance. Other files carry a comment and have the point index
    ''' computed.
    ''' </summary>
    Public Class TelcordiaKeyEventsBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public Parent As Telcordia_SR4731_File
        Public BlockID As String
        Public NumberOfEvents As Short
        Public Events() As TelcordiaKeyEvent
        Public LinkLoss As Integer
        ''' <summary>
        ''' Two entries each (bounds 0 to 1), matching the two marker positions read and written
        ''' after the link loss and after the ORL.
        ''' </summary>
        Public LinkLossMarkerPositions(1) As Integer
        Public OpticalReturnLoss As UShort
        Public OpticalReturnLossMarkerPositions(1) As Integer

        Public Sub New(ByVal p As Telcordia_SR4731_File)

            Me.Parent = p
            Me.NumberOfEvents = 0
            Me.LinkLoss = 0
            Me.LinkLossMarkerPositions(0) = 0
            Me.LinkLossMarkerPositions(1) = 0
            Me.OpticalReturnLoss = 0
            Me.OpticalReturnLossMarkerPositions(0) = 0
            Me.OpticalReturnLossMarkerPositions(1) = 0

        End Sub

        ''' <summary>
        ''' Reads the event records and notes whether any ends with E or R, then reads the trailer.
        ''' For TTI files lacking such an event it adds an end marker, and it finally sorts the
        ''' events by propagation time.
        ''' </summary>
        Public Function Parse() As Boolean

            Dim index As Integer = 0
            Dim EOF_OR_Receive As Boolean = False

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "KeyEvents") Then

                Return False

            End If

            Me.NumberOfEvents = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            ' A count of 0 gives an empty array; a negative count makes ReDim throw.
            ReDim Preserve Me.Events(Me.NumberOfEvents - 1)

            For i As Integer = 0 To Me.NumberOfEvents - 1

                Me.Events(i) = New TelcordiaKeyEvent
                Me.Events(i).EventNumber = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
                Me.Events(i).EventPropagationTime = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                Me.Events(i).AttenuationCoefficientLeadInFiber = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
                Me.Events(i).EventLoss = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
                Me.Events(i).EventReflectance = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)

                For k As Integer = 0 To 5

                    Me.Events(i).EventCode(k) = Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)

                Next k

                For k As Integer = 0 To 1

                    Me.Events(i).LossMeasurementTechnique(k) = Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)

                Next k

                For k As Integer = 0 To 4

                    Me.Events(i).MarkerLocations(k) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)

                Next k

                ' Depends on SupplierParamsBlock having been parsed before this block.
                If Me.Parent.SupplierParamsBlock.TTIFile Then

                    Me.Events(i).PassFail = Telcordia_SR4731_File.Parse_ReadCharacter(Data, index)
                    Me.Events(i).TwoPointLoss = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
                    Me.Events(i).dBPerKm = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
                    Me.Events(i).DataPointIndex = Telcordia_SR4731_File.Parse_ReadUInt32(Data, index)
                    Me.Events(i).DistanceInKmX1000 = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)

                Else

                    Me.Events(i).Comment = Telcordia_SR4731_File.Parse_ReadString(Data, index)
                    Me.Events(i).DistanceInKmX1000 = -1
                    ' The point index is worked out from the propagation time; DataSpacing is the
                    ' time for 10000 points in the same units.
                    If Me.Parent.FixedParamsBlock.DataSpacing > 0 Then
                        ' Example: propagation time 5000 with DataSpacing 100000 gives index 500,
                        ' and negative results are clamped to 0. With DataSpacing 0 the index
                        ' stays 0.
                        Me.Events(i).DataPointIndex = CUInt(Math.Max(0, Math.Round(Me.Events(i).EventPropagationTime * 10000.0# / Me.Parent.FixedParamsBlock.DataSpacing)))
                    End If

                End If

                ' Only the second code letter is checked, and only upper-case E or R count.
                If (Me.Events(i).EventCode(1) = "E") Or (Me.Events(i).EventCode(1) = "R") Then

                    EOF_OR_Receive = True

                End If

            Next i

            Me.LinkLoss = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            For i As Integer = 0 To 1
                Me.LinkLossMarkerPositions(i) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Next i
            Me.OpticalReturnLoss = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            For i As Integer = 0 To 1
                Me.OpticalReturnLossMarkerPositions(i) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Next i

            'Some TTI based files have no EOF event, we must fix the file
            If (Me.Parent.SupplierParamsBlock.TTIFile And Not EOF_OR_Receive) Then

                Me.AttemptToFixOldTTIFileWithNoEnd()

            End If

            ' Sorting last means the marking above works in file order, while callers see the
            ' events in time order.
            Me.SortEvents()

            Return True

        End Function

        ''' <summary>
        ''' Replaces the event list with a new one that has a copy of e placed before the existing
        ''' event at Position. Every event, e included, is copied, so the caller's objects are not
        ''' shared. Position must lie between 0 and Events.Length - 1 for e to be placed. Example:
        ''' two events with Position 1 give event 0, e, event 1.
        ''' </summary>
        Public Sub Insert(ByVal Position As Integer, ByVal e As TelcordiaKeyEvent)

            ' The list always keeps one spare slot at its end: each copy is written into the last
            ' slot and the array is then grown, and the final ReDim removes the spare.
            Dim ne(0) As TelcordiaKeyEvent

            For i As Integer = 0 To CInt(Me.Events.Length - 1)

                If i = Position Then

                    'Insert
                    ne(ne.Length - 1) = New TelcordiaKeyEvent(e)
                    ReDim Preserve ne(ne.Length)

                End If

                'Just tranfer from the events list
                ne(ne.Length - 1) = New TelcordiaKeyEvent(Me.Events(i))
                ReDim Preserve ne(ne.Length)

            Next

            ReDim Preserve ne(ne.Length - 2)
            Me.Events = ne
            Me.NumberOfEvents += CShort(1)

        End Sub

        ''' <summary>
        ''' The size is 34 fixed bytes (name 10, count 2, link loss 4, two markers 8, ORL 2, two
        ''' markers 8) plus 55 per event. Each record is always written with the TTI tail, whatever
        ''' the supplier, and NumberOfEvents must not exceed the length of Events.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = (34 + (Me.NumberOfEvents * 55))

            ReDim Preserve Data(TotalLength - 1)

            Telcordia_SR4731_File.Pack_WriteString("KeyEvents", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt16(Me.NumberOfEvents, Me.Data, DataIndex)

            For e As Integer = 0 To Me.NumberOfEvents - 1

                Telcordia_SR4731_File.Pack_WriteInt16(Me.Events(e).EventNumber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Events(e).EventPropagationTime, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt16(Me.Events(e).AttenuationCoefficientLeadInFiber, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt16(Me.Events(e).EventLoss, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt32(Me.Events(e).EventReflectance, Me.Data, DataIndex)

                For i As Integer = 0 To 5

                    Telcordia_SR4731_File.Pack_WriteCharacter(Me.Events(e).EventCode(i), Me.Data, DataIndex)

                Next i

                For i As Integer = 0 To 1

                    Telcordia_SR4731_File.Pack_WriteCharacter(Me.Events(e).LossMeasurementTechnique(i), Me.Data, DataIndex)

                Next i

                For i As Integer = 0 To 4

                    Telcordia_SR4731_File.Pack_WriteInt32(Me.Events(e).MarkerLocations(i), Me.Data, DataIndex)

                Next i

                Telcordia_SR4731_File.Pack_WriteCharacter(Me.Events(e).PassFail, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt16(Me.Events(e).TwoPointLoss, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteInt16(Me.Events(e).dBPerKm, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(Me.Events(e).DataPointIndex, Me.Data, DataIndex)
                ' DistanceInKmX1000 goes through the Integer-typed unsigned writer, giving the
                ' same 4 bytes as a signed write.
                Telcordia_SR4731_File.Pack_WriteUInt32(Me.Events(e).DistanceInKmX1000, Me.Data, DataIndex)
            Next

            Telcordia_SR4731_File.Pack_WriteInt32(Me.LinkLoss, Me.Data, DataIndex)
            For i As Integer = 0 To 1

                Telcordia_SR4731_File.Pack_WriteInt32(Me.LinkLossMarkerPositions(i), Me.Data, DataIndex)

            Next i
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.OpticalReturnLoss), Me.Data, DataIndex)
            For i As Integer = 0 To 1

                Telcordia_SR4731_File.Pack_WriteInt32(Me.OpticalReturnLossMarkerPositions(i), Me.Data, DataIndex)

            Next i

        End Sub

        ''' <summary>
        ''' Runs for TTI files with no E or R event. If any earlier event shares the last event's
        ''' point index, that earlier event gets second letter E and the last event gets L, which
        ''' ConvertToInternalTraceFormat_KeyEvents treats as the end of the list. Example: indexes
        ''' 100, 900, 900 → the second becomes E and the third L.
        ''' </summary>
        Private Sub AttemptToFixOldTTIFileWithNoEnd()

            Dim i As Integer

            If Me.Events.Length = 0 Then

                Exit Sub

            End If

            Dim LastDataPointIndex As Object = Me.Events.Last.DataPointIndex
            For i = 0 To Me.Events.Length - 2

                If Me.Events(i).DataPointIndex = LastDataPointIndex Then

                    Me.Events(i).EventCode(1) = "E"
                    Me.Events.Last.EventCode(1) = "L"

                End If

            Next i

        End Sub

        ''' <summary>
        ''' Selection sort by propagation time: each pass copies the earliest remaining event into
        ''' the new array, then marks the original with Integer.MaxValue so later passes skip it.
        ''' The copy is taken before marking, so sorted events keep their real times. Equal times
        ''' keep their file order, because only a strictly smaller time replaces the current pick.
        ''' </summary>
        Private Sub SortEvents()

            Dim min As Integer = -1
            Dim min_loc As Integer = Integer.MaxValue
            Dim newLoc(Me.Events.Length - 1) As TelcordiaKeyEvent

            For x As Integer = 0 To Me.Events.Length - 1

                min_loc = Integer.MaxValue
                min = -1
                For x1 As Integer = 0 To Me.Events.Length - 1

                    If Me.Events(x1).EventPropagationTime = Integer.MaxValue Then Continue For
                    If Me.Events(x1).EventPropagationTime < min_loc Then
                        min_loc = Me.Events(x1).EventPropagationTime
                        min = x1
                    End If

                Next
                newLoc(x) = New TelcordiaKeyEvent(Me.Events(min))
                Me.Events(min).EventPropagationTime = Integer.MaxValue

            Next
            Me.Events = newLoc

        End Sub

        ''' <summary>
        ''' One key event record. EventCode holds 6 letters, LossMeasurementTechnique 2 and
        ''' MarkerLocations 5, each sized by its initializer.
        ''' </summary>
        Public Class TelcordiaKeyEvent

            Public EventNumber As Short
            Public EventPropagationTime As Integer
            Public AttenuationCoefficientLeadInFiber As Short
            Public EventLoss As Short
            Public EventReflectance As Integer
            Public EventCode() As Char = New Char(5) {}
            Public LossMeasurementTechnique() As Char = New Char(1) {}
            Public MarkerLocations() As Integer = New Integer(4) {}
            Public PassFail As Char
            Public TwoPointLoss As Short
            Public dBPerKm As Short
            Public DataPointIndex As UInteger
            Public DistanceInKmX1000 As Integer
            Public Comment As String

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Copies every field, including array elements into this object's own arrays, so the
            ''' copy shares no array with CopyFrom.
            ''' </summary>
            Public Sub New(ByVal CopyFrom As TelcordiaKeyEvent)

                Me.EventNumber = CopyFrom.EventNumber
                Me.EventPropagationTime = CopyFrom.EventPropagationTime
                Me.AttenuationCoefficientLeadInFiber = CopyFrom.AttenuationCoefficientLeadInFiber
                Me.EventLoss = CopyFrom.EventLoss
                Me.EventReflectance = CopyFrom.EventReflectance
                Me.EventCode(0) = CopyFrom.EventCode(0)
                Me.EventCode(1) = CopyFrom.EventCode(1)
                Me.EventCode(2) = CopyFrom.EventCode(2)
                Me.EventCode(3) = CopyFrom.EventCode(3)
                Me.EventCode(4) = CopyFrom.EventCode(4)
                Me.EventCode(5) = CopyFrom.EventCode(5)
                Me.LossMeasurementTechnique(0) = CopyFrom.LossMeasurementTechnique(0)
                Me.LossMeasurementTechnique(1) = CopyFrom.LossMeasurementTechnique(1)
                Me.MarkerLocations(0) = CopyFrom.MarkerLocations(0)
                Me.MarkerLocations(1) = CopyFrom.MarkerLocations(1)
                Me.MarkerLocations(2) = CopyFrom.MarkerLocations(2)
                Me.MarkerLocations(3) = CopyFrom.MarkerLocations(3)
                Me.MarkerLocations(4) = CopyFrom.MarkerLocations(4)
                Me.PassFail = CopyFrom.PassFail
                Me.TwoPointLoss = CopyFrom.TwoPointLoss
                Me.dBPerKm = CopyFrom.dBPerKm
                Me.DataPointIndex = CopyFrom.DataPointIndex
                Me.DistanceInKmX1000 = CopyFrom.DistanceInKmX1000
                Me.Comment = CopyFrom.Comment

            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Placeholder for the link parameters block: it only keeps the bytes and revision the Map gave
    ''' it.
    ''' </summary>
    Public Class TelcordiaLinkParamsBlock

        Public Data() As Byte
        Public RevisionNumber As UShort

        Public Sub New()

        End Sub

        Public Sub Parse()

        End Sub

        Public Sub Pack()

        End Sub

    End Class

    ''' <summary>
    ''' Data points block: a total count, then for each scale factor its point count, its factor and
    ''' its 16-bit samples. Conversion uses only the first set.
    ''' </summary>
    Public Class TelcordiaDataPointsBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String = ""
        Public NumDataPoints As Integer
        Public NumScaleFactors As Short
        Public NumDataPointsUsingScaleFactor() As Integer
        Public ScaleFactors() As Short
        Public DataPointsForScaleFactor()() As UShort

        ''' <summary>
        ''' Reads the sets in order after checking the block name. A point count that is negative,
        ''' or that would need more bytes than remain, makes Parse return False.
        ''' </summary>
        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "DataPts") Then

                Return False

            End If

            Me.NumDataPoints = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.NumScaleFactors = Telcordia_SR4731_File.Parse_ReadInt16(Data, index)
            ReDim Preserve Me.NumDataPointsUsingScaleFactor(Me.NumScaleFactors - 1)
            ReDim Preserve Me.ScaleFactors(Me.NumScaleFactors - 1)
            ReDim Preserve Me.DataPointsForScaleFactor(Me.NumScaleFactors - 1)

            For i As Integer = 0 To Me.NumScaleFactors - 1

                Me.NumDataPointsUsingScaleFactor(i) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
                ' Each point takes 2 bytes, and 2 more are needed for the factor that follows the
                ' count. Example: a 100-byte block with index 20 after the count leaves 78 bytes,
                ' so at most 39 points pass.
                If Me.NumDataPointsUsingScaleFactor(i) < 0 OrElse CLng(Me.NumDataPointsUsingScaleFactor(i)) * 2 > CLng(Data.Length) - index - 2 Then
                    Return False
                End If
                ReDim Preserve Me.DataPointsForScaleFactor(i)(Me.NumDataPointsUsingScaleFactor(i) - 1)
                Me.ScaleFactors(i) = CShort(Telcordia_SR4731_File.Parse_ReadInt16(Data, index))

                For k As Integer = 0 To Me.NumDataPointsUsingScaleFactor(i) - 1

                    Me.DataPointsForScaleFactor(i)(k) = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)

                Next k

            Next

            Return True

        End Function

        Public Sub Pack()

        End Sub

    End Class

    ''' <summary>
    ''' TTI block: month, day, year, hour and minute as 16-bit values, plus the DateTime built from
    ''' them. The field defaults are what Pack writes when nothing was loaded.
    ''' </summary>
    Public Class TelcordiaCustomBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public Month As UShort = 0
        Public Day As UShort = 1
        Public Year As UShort = 1970
        Public Hour As UShort = 0
        Public Minute As UShort = 0
        Public DotNetDate As DateTime

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TTI") Then

                Return False

            End If

            Me.Month = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.Day = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.Year = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.Hour = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.Minute = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)

            Try
                ' An impossible combination, such as month 0, makes the constructor throw, and the
                ' current local time is used instead.
                Me.DotNetDate = New DateTime(Me.Year, Me.Month, Me.Day, Me.Hour, Me.Minute, 0)
            Catch ex As Exception

                Me.DotNetDate = Now

            End Try

            Return True

        End Function

        ''' <summary>
        ''' 14 bytes: the name and terminator (4) plus five 2-byte fields.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = 14

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TTI", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.Month), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.Day), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.Year), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.Hour), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.Minute), Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' TT2 block: ORL and link loss thresholds, and an optional complete-averages count that a
    ''' shorter block may lack.
    ''' </summary>
    Public Class TelcordiaCustom2Block

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public ORLThresh As UShort = 0
        Public LinkThresh As UShort = 0
        Public CompleteAverages As UShort = 0


        Public Function Parse() As Boolean

            Dim index As Integer = 0


            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TT2") Then

                Return False

            End If

            Me.ORLThresh = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Me.LinkThresh = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            ' The count is the last field; a block ending before it throws here, and the count
            ' keeps its previous value.
            Try
                Me.CompleteAverages = Telcordia_SR4731_File.Parse_ReadUInt16(Data, index)
            Catch

            End Try

            Return True

        End Function

        ''' <summary>
        ''' Comparing a UShort with Nothing means comparing with 0, so the count is written only
        ''' when nonzero: 10 bytes with it, 8 without (4 for the name, 2 per field).
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            If Not Me.CompleteAverages = Nothing Then
                TotalLength = 10
            Else
                TotalLength = 8
            End If

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TT2", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.ORLThresh), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.LinkThresh), Me.Data, DataIndex)
            If Not Me.CompleteAverages = Nothing Then
                Telcordia_SR4731_File.Pack_WriteUInt16(CUShort(Me.CompleteAverages), Me.Data, DataIndex)
            End If

        End Sub

    End Class

    ''' <summary>
    ''' TT3 block: job ID, customer and company as null-terminated text.
    ''' </summary>
    Public Class TelcordiaCustom3Block

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public JobID As String = ""
        Public Customer As String = ""
        Public Company As String = ""

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TT3") Then

                Return False

            End If

            Me.JobID = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.Customer = Telcordia_SR4731_File.Parse_ReadString(Data, index)
            Me.Company = Telcordia_SR4731_File.Parse_ReadString(Data, index)

            Return True

        End Function

        ''' <summary>
        ''' 4 bytes for the name and terminator, plus each text's length and terminator.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = (4 + (Me.JobID.Length + 1) + (Me.Customer.Length + 1) + (Me.Company.Length + 1))

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TT3", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.JobID, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.Customer, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteString(Me.Company, Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' TT4 block: cursor positions, splice offsets, zoom values and the launch and receive indexes.
    ''' Zoom, launch, receive and ZoomY are stored ×1000 as integers, so they are held here as
    ''' Double.
    ''' </summary>
    Public Class TelcordiaCustom4Block

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public CursorAIndex As Integer
        Public CursorBIndex As Integer
        ''' <summary>
        ''' Bounds 0 to 8 give nine elements; only elements 0 to 7 are read, written and converted.
        ''' </summary>
        Public SpliceOffsets(8) As Integer
        Public ActiveCursor As Integer
        Public Zoom As Double
        Public ZoomY As Double
        Public LaunchIndex As Double
        Public ReceiveIndex As Double

        ''' <summary>
        ''' Defaults used when the file has no TT4 block, since Pack always writes one.
        ''' </summary>
        Public Sub New()

            Me.CursorAIndex = 0
            Me.CursorBIndex = 0
            Me.SpliceOffsets(0) = -64
            Me.SpliceOffsets(1) = 0
            Me.SpliceOffsets(2) = 32
            Me.SpliceOffsets(3) = 64
            Me.SpliceOffsets(4) = -64
            Me.SpliceOffsets(5) = 0
            Me.SpliceOffsets(6) = 32
            Me.SpliceOffsets(7) = 64
            Me.Zoom = 1
            Me.ZoomY = 1
            Me.LaunchIndex = 0

        End Sub

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TT4") Then

                Return False

            End If

            Me.CursorAIndex = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.CursorBIndex = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(0) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(1) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(2) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(3) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(4) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(5) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(6) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.SpliceOffsets(7) = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            Me.ActiveCursor = Telcordia_SR4731_File.Parse_ReadInt32(Data, index)
            ' Example: a stored 1500 gives Zoom 1.5, and a stored launch value of 250000 gives
            ' index 250.
            Me.Zoom = Telcordia_SR4731_File.Parse_ReadInt32(Data, index) / 1000.0F
            Me.LaunchIndex = Telcordia_SR4731_File.Parse_ReadInt32(Data, index) / 1000.0F
            Me.ReceiveIndex = Telcordia_SR4731_File.Parse_ReadInt32(Data, index) / 1000.0F

            ' ZoomY is the last field; a block ending before it sets ZoomY to 1.
            Try
                Me.ZoomY = Telcordia_SR4731_File.Parse_ReadInt32(Data, index) / 1000.0F
            Catch ex As Exception
                Me.ZoomY = 1
            End Try

            If Me.ReceiveIndex = 0 Then
                'Some older Voyager 8.60 files store the Receive Index as an bt value of 0.  Even if there is no reflective event.
                Me.ReceiveIndex = 2147483647
            End If

            Return True

        End Function

        ''' <summary>
        ''' 64 bytes: the name and terminator (4) plus fifteen 4-byte fields.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = 64

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TT4", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.CursorAIndex, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.CursorBIndex, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(0), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(1), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(2), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(3), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(4), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(5), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(6), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.SpliceOffsets(7), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(Me.ActiveCursor, Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(CInt(Me.Zoom * 1000), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(CInt(Me.LaunchIndex * 1000), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(CInt(Me.ReceiveIndex * 1000), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteInt32(CInt(Me.ZoomY * 1000), Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' TTI_SCOPE block: the image bytes follow the name directly, with no length field, so the
    ''' image size is the block length minus 10.
    ''' </summary>
    Public Class TelcordiaCustomScopeImageBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public ImageRaw() As Byte = Nothing

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TTI_SCOPE") Then

                Return False

            End If

            ' Sized to Data.Length - 10 bytes, every byte after the name and terminator, then
            ' filled in one pass.
            ReDim Preserve Me.ImageRaw(Me.Data.Length - 11)
            Telcordia_SR4731_File.Parse_ReadByteArray(Me.ImageRaw, Data, index)

        End Function

        ''' <summary>
        ''' A missing or empty image makes Data Nothing, which keeps the block out of the Map and
        ''' out of the saved file.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            If Me.ImageRaw Is Nothing Then

                Me.Data = Nothing

                Exit Sub

            End If

            If Me.ImageRaw.Length = 0 Then

                Me.Data = Nothing

                Exit Sub

            End If

            'First, calculate total length
            TotalLength = 10 + Me.ImageRaw.Length

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TTI_SCOPE", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteByteArray(Me.ImageRaw, Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' TTI_SCOPE2 block: same layout as TTI_SCOPE, but the name takes 11 bytes, so every offset is
    ''' one larger.
    ''' </summary>
    Public Class TelcordiaCustomScopeImageBlock2

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public ImageRaw() As Byte = Nothing

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TTI_SCOPE2") Then

                Return False

            End If

            ReDim Preserve Me.ImageRaw(Me.Data.Length - 12)
            Telcordia_SR4731_File.Parse_ReadByteArray(Me.ImageRaw, Data, index)

        End Function

        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            If Me.ImageRaw Is Nothing Then

                Me.Data = Nothing

                Exit Sub

            End If

            If Me.ImageRaw.Length = 0 Then

                Me.Data = Nothing

                Exit Sub

            End If

            'First, calculate total length
            TotalLength = 11 + Me.ImageRaw.Length

            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TTI_SCOPE2", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteByteArray(Me.ImageRaw, Me.Data, DataIndex)

        End Sub

    End Class

    ''' <summary>
    ''' TTI_LTS block: the bytes after the name are kept whole as a Class_LTS_File's raw data.
    ''' </summary>
    Public Class TelcordiaCustomLTSBlock

        Public Data() As Byte
        Public RevisionNumber As UShort = 0
        Public BlockID As String
        Public LTSFile As Class_LTS_File = Nothing

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Used by ConvertFromInternalTraceFormat_LTSFile to wrap the trace's raw LTS bytes; Data
        ''' stays Nothing until Pack.
        ''' </summary>
        Public Sub New(ByRef data() As Byte)

            Me.LTSFile = New Class_LTS_File(data)

        End Sub

        ''' <summary>
        ''' Copies everything after the 8-byte name and terminator into a new Class_LTS_File, then
        ''' has that object parse its own contents.
        ''' </summary>
        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TTI_LTS") Then

                Return False

            End If

            Me.LTSFile = New Class_LTS_File
            ReDim Preserve Me.LTSFile.raw(Me.Data.Length - 9)
            Telcordia_SR4731_File.Parse_ReadByteArray(Me.LTSFile.raw, Me.Data, index)
            Me.LTSFile.parse()

        End Function

        ''' <summary>
        ''' Builds Data only when an LTS file is present: 8 bytes of name plus the raw bytes.
        ''' Otherwise Data is left as it was.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            If Not Me.LTSFile Is Nothing Then

                TotalLength = 8 + Me.LTSFile.raw.Length
                ReDim Preserve Me.Data(TotalLength - 1)

                'fill and pack
                Telcordia_SR4731_File.Pack_WriteString("TTI_LTS", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByteArray(Me.LTSFile.raw, Me.Data, DataIndex)

            End If

        End Sub

    End Class

    ''' <summary>
    ''' TREND block: five fixed-width ASCII fields (32, 16, 16, 32 and 16 bytes), followed by six
    ''' pairs of an enable byte and a limit stored ×10000.
    ''' </summary>
    Public Class TelcordiaCustomTrendBlock

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public ModelNumber As String = ""
        Public SerialNumber As String = ""
        Public VersionNumber As String = ""
        Public TestStandard As String = ""
        Public CalibrationDate As String = ""
        Public LinkLossEnabled As Boolean = False
        Public SpliceLossEnabled As Boolean = False
        Public ConnectorLossEnabled As Boolean = False
        Public SystemORLEnabled As Boolean = False
        Public LengthEnabled As Boolean = False
        Public AttenuationEnabled As Boolean = False
        Public LinkLossMax As Single = 0
        Public SpliceLossMax As Single = 0
        Public ConnectorLossMax As Single = 0
        Public SystemORLMax As Single = 0
        Public LengthMax As Single = 0
        Public AttenuationMax As Single = 0

        Public Function Parse() As Boolean

            Dim index As Integer = 0
            Dim val As Integer
            ' The two buffers are reused for the fields of matching width.
            Dim ModelNumberBuf(31) As Byte
            Dim SerialNumberBuf(15) As Byte


            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TREND") Then

                Return False

            End If
            Me.BlockID = "TREND"
            Telcordia_SR4731_File.Parse_ReadByteArray(ModelNumberBuf, Me.Data, index)
            ' Fixed-width text is decoded whole, so unused bytes remain in the string as zero
            ' characters.
            Me.ModelNumber = System.Text.Encoding.ASCII.GetString(ModelNumberBuf)
            Telcordia_SR4731_File.Parse_ReadByteArray(SerialNumberBuf, Me.Data, index)
            Me.SerialNumber = System.Text.Encoding.ASCII.GetString(SerialNumberBuf)
            Telcordia_SR4731_File.Parse_ReadByteArray(SerialNumberBuf, Me.Data, index)
            Me.VersionNumber = System.Text.Encoding.ASCII.GetString(SerialNumberBuf)
            Telcordia_SR4731_File.Parse_ReadByteArray(ModelNumberBuf, Me.Data, index)
            Me.TestStandard = System.Text.Encoding.ASCII.GetString(ModelNumberBuf)
            Telcordia_SR4731_File.Parse_ReadByteArray(SerialNumberBuf, Me.Data, index)
            Me.CalibrationDate = System.Text.Encoding.ASCII.GetString(SerialNumberBuf)

            Me.LinkLossEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
            val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
            ' Limits are stored ×10000 and rounded to 2 places: 15000 → 1.5, 12345 → 1.23.
            Me.LinkLossMax = Math.Round(val / 10000.0#, 2)
            Me.SpliceLossEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
            val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
            Me.SpliceLossMax = Math.Round(val / 10000.0#, 2)
            Me.ConnectorLossEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
            val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
            Me.ConnectorLossMax = Math.Round(val / 10000.0#, 2)
            Me.SystemORLEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
            val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
            Me.SystemORLMax = Math.Round(val / 10000.0#, 2)
            ' The length and attenuation pairs are optional. When the block ends early, the values
            ' read so far remain and the rest keep their previous values.
            Try
                Me.LengthEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
                val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
                Me.LengthMax = Math.Round(val / 10000.0#, 2)
                Me.AttenuationEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
                val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
                Me.AttenuationMax = Math.Round(val / 10000.0#, 2)
            Catch ex As Exception
                'Voyager 8.8 trend files handled here
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Writes only when Data is already present, as after loading a file with this block. 148
        ''' bytes: 6 for the name, 112 for the text fields and 30 for six pairs of 1 + 4 bytes.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0
            Dim ModelNumberBuf(31) As Byte
            Dim SerialNumberBuf(15) As Byte

            'First, calculate total length
            If Not Me.Data Is Nothing Then

                TotalLength = 148
                ReDim Preserve Me.Data(TotalLength - 1)

                'fill and pack
                Telcordia_SR4731_File.Pack_WriteString("TREND", Me.Data, DataIndex)
                ModelNumberBuf = System.Text.Encoding.ASCII.GetBytes(Me.ModelNumber)
                ' Array.Resize pads short text with zero bytes and cuts long text, keeping each
                ' field at its fixed width.
                Array.Resize(ModelNumberBuf, 32)
                Telcordia_SR4731_File.Pack_WriteByteArray(ModelNumberBuf, Me.Data, DataIndex)
                SerialNumberBuf = System.Text.Encoding.ASCII.GetBytes(Me.SerialNumber)
                Array.Resize(SerialNumberBuf, 16)
                Telcordia_SR4731_File.Pack_WriteByteArray(SerialNumberBuf, Me.Data, DataIndex)
                SerialNumberBuf = System.Text.Encoding.ASCII.GetBytes(Me.VersionNumber)
                Array.Resize(SerialNumberBuf, 16)
                Telcordia_SR4731_File.Pack_WriteByteArray(SerialNumberBuf, Me.Data, DataIndex)
                ModelNumberBuf = System.Text.Encoding.ASCII.GetBytes(Me.TestStandard)
                Array.Resize(ModelNumberBuf, 32)
                Telcordia_SR4731_File.Pack_WriteByteArray(ModelNumberBuf, Me.Data, DataIndex)
                SerialNumberBuf = System.Text.Encoding.ASCII.GetBytes(Me.CalibrationDate)
                Array.Resize(SerialNumberBuf, 16)
                Telcordia_SR4731_File.Pack_WriteByteArray(SerialNumberBuf, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.LinkLossEnabled, 255, 0)), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.LinkLossMax * 10000), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.SpliceLossEnabled, 255, 0)), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.SpliceLossMax * 10000), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.ConnectorLossEnabled, 255, 0)), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.ConnectorLossMax * 10000), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.SystemORLEnabled, 255, 0)), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.SystemORLMax * 10000), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.LengthEnabled, 255, 0)), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.LengthMax * 10000), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.AttenuationEnabled, 255, 0)), Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.AttenuationMax * 10000), Me.Data, DataIndex)

            End If

        End Sub

    End Class

    ''' <summary>
    ''' TREND2 block: long file name, company, customer and job ID as null-terminated text.
    ''' </summary>
    Public Class TelcordiaCustomTrendBlock2

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public LongFilename As String = ""
        Public CompanyName As String = ""
        Public CustomerName As String = ""
        Public JobID As String = ""

        Public Function Parse() As Boolean

            Dim index As Integer = 0

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TREND2") Then

                Return False

            End If
            Me.BlockID = "TREND2"
            Me.LongFilename = Telcordia_SR4731_File.Parse_ReadString(Me.Data, index)
            Me.CompanyName = Telcordia_SR4731_File.Parse_ReadString(Me.Data, index)
            Me.CustomerName = Telcordia_SR4731_File.Parse_ReadString(Me.Data, index)
            Me.JobID = Telcordia_SR4731_File.Parse_ReadString(Me.Data, index)

            Return True

        End Function

        ''' <summary>
        ''' Writes only when Data is already present. The size is 7 bytes for the name and
        ''' terminator plus each text's length and terminator, and the array is cleared first so no
        ''' preserved bytes remain.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            If Me.Data Is Nothing = False Then

                TotalLength = (7 + (Me.LongFilename.Length + 1) + (Me.CompanyName.Length + 1) + (Me.CustomerName.Length + 1) + (Me.JobID.Length + 1))
                ReDim Preserve Me.Data(TotalLength - 1)
                Array.Clear(Me.Data, 0, TotalLength)

                'fill and pack
                Telcordia_SR4731_File.Pack_WriteString("TREND2", Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteString(Me.LongFilename, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteString(Me.CompanyName, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteString(Me.CustomerName, Me.Data, DataIndex)
                Telcordia_SR4731_File.Pack_WriteString(Me.JobID, Me.Data, DataIndex)

            End If

        End Sub

    End Class

    ''' <summary>
    ''' TREND3 block: one enable byte and a span attenuation threshold stored ×10000.
    ''' </summary>
    Public Class TelcordiaCustomTrendBlock3

        Public Data() As Byte
        Public RevisionNumber As UShort
        Public BlockID As String
        Public SpanAttenuationThreshold As Single = 0
        Public SpanAttenuationThresholdEnabled As Boolean = False

        Public Function Parse() As Boolean

            Dim index As Integer = 0
            Dim val As Integer

            If Me.Data Is Nothing Then

                Return False

            End If

            If Not Telcordia_SR4731_File.Parse_MatchString(Data, index, "TREND3") Then

                Return False

            End If
            Me.BlockID = "TREND3"
            Me.SpanAttenuationThresholdEnabled = Telcordia_SR4731_File.Parse_ReadBool(Me.Data, index)
            val = Telcordia_SR4731_File.Parse_ReadInt32(Me.Data, index)
            ' Example: a stored 2500 gives 0.25.
            Me.SpanAttenuationThreshold = Math.Round(val / 10000.0#, 2)

            Return True

        End Function

        ''' <summary>
        ''' 12 bytes: 7 for the name and terminator, 1 for the flag and 4 for the value.
        ''' </summary>
        Public Sub Pack()

            Dim TotalLength As Integer = 0
            Dim DataIndex As Integer = 0

            'First, calculate total length
            TotalLength = 12
            ReDim Preserve Me.Data(TotalLength - 1)

            'fill and pack
            Telcordia_SR4731_File.Pack_WriteString("TREND3", Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteByte(CByte(IIf(Me.SpanAttenuationThresholdEnabled, 255, 0)), Me.Data, DataIndex)
            Telcordia_SR4731_File.Pack_WriteUInt32(CInt(Me.SpanAttenuationThreshold * 10000), Me.Data, DataIndex)

        End Sub

    End Class

End Class
