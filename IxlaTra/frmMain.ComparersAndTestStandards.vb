' Supplies the main form with list sorting rules, fiber test limits and small data holders for
' file lists and printing. Two IComparer classes order ListView rows. One compares the leading
' whole number of a column. The other keeps a [BACK] row on top and sorts the rest by number, date
' or text, depending on the column index. Each test limit is a value paired with an Enabled flag,
' and TestStandardClass groups fifteen of them with a name, copying and comparing them field by
' field. FileHelper walks a directory tree without recursion, and MySerialPort wraps a blocking
' line read so that failures come back as a return value instead of an exception.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Partial Public Class ListViewItemComparer_Numeric
        Implements IComparer
        ''' <summary>
        ''' Orders rows by the leading whole number in the sort column. A row with only its main
        ''' item counts as having no value and is placed before any row that has subitems. Two such
        ''' rows tie. These early returns skip the order inversion below, so they hold in both sort
        ''' directions.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim listviewX As ListViewItem
            Dim listviewY As ListViewItem

            ' Cast the objects to be compared to ListViewItem objects
            listviewX = CType(x, ListViewItem)
            ' Both arguments must be ListViewItem objects, or CType raises an InvalidCastException
            ' before any comparison happens.
            listviewY = CType(y, ListViewItem)

            ' Compare the two items
            If listviewX.SubItems.Count = 1 Then
                If listviewY.SubItems.Count = 1 Then Return 0
                Return -1
            ElseIf listviewY.SubItems.Count = 1 Then
                Return 1
            End If

            Dim stringX As String
            Dim stringY As String

            ' column must be a valid subitem index for both rows, or SubItems raises an
            ' ArgumentOutOfRangeException; rows with one subitem never reach this point.
            stringX = listviewX.SubItems(column).Text
            stringY = listviewY.SubItems(column).Text


            ' check for times, such as "5h 4m"
            Dim Stringarray1() As String = stringX.Split(New Char() {" "c})
            Dim Stringarray2() As String = stringY.Split(New Char() {" "c})

            Dim Hours1 As Integer
            Dim Hours2 As Integer
            Dim result As Integer
            ' If CInt cannot convert either token, the catch leaves the rows equal, so such rows
            ' have no defined order against the others. For example, "12" against "3" gives 12 > 3
            ' and a result of 1.
            Try
                Hours1 = CInt(Stringarray1(0))
                Hours2 = CInt(Stringarray2(0))
                If Hours1 < Hours2 Then
                    result = -1 'the x item has a shorter time and therefore is a faster test
                ElseIf Hours1 > Hours2 Then
                    result = 1
                Else
                    result = 0
                End If
            Catch ex As Exception
                result = 0
            End Try

            ' Determine whether the sort order is ascending.
            If (order = SortOrder.Ascending) Then
                ' Invert the result.
                result *= -1
            End If

            Return result
        End Function
    End Class

    ''' <summary>
    ''' Sorts a list view in which a [BACK] navigation row stays first. The remaining rows sort by
    ''' the column and direction fixed at construction.
    ''' </summary>
    Public Class ProjectListComparer
        Implements System.Collections.IComparer

        ''' <summary>
        ''' A row counts as the back entry only when its main Text equals this string exactly, with
        ''' case included.
        ''' </summary>
        Public Const BackEntryText As String = "[BACK]"
        Private column As Integer
        Private order As SortOrder

        Public Sub New(ByVal _column As Integer, ByVal _order As SortOrder)
            column = _column
            order = _order
        End Sub

        Public Shared Function IsBackEntry(ByVal item As ListViewItem) As Boolean
            ' A Nothing item returns False instead of raising an error when Text is read.
            If (item Is Nothing) Then Return False
            Return item.Text = BackEntryText
        End Function

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' DirectCast needs the arguments to be ListViewItem instances; any other type raises
            ' an InvalidCastException.
            Dim itemX As ListViewItem = DirectCast(x, ListViewItem)
            Dim itemY As ListViewItem = DirectCast(y, ListViewItem)

            ' These checks run before the direction is applied, so the back entry stays on top in
            ' both ascending and descending order. Two back entries tie.
            If (IsBackEntry(itemX) And IsBackEntry(itemY)) Then
                Return 0
            ElseIf (IsBackEntry(itemX)) Then
                Return -1
            ElseIf (IsBackEntry(itemY)) Then
                Return 1
            End If

            Dim result As Integer

            ' Column 1 compares as integers, column 2 as dates, and any other column as text
            ' through String.Compare, which is culture-sensitive and case-sensitive. For example,
            ' "10" and "9" in column 1 give 10 > 9, whereas in column 0 the text "10" sorts before
            ' "9".
            If (column = 1) Then
                result = GetNumber(itemX).CompareTo(GetNumber(itemY))
            ElseIf (column = 2) Then
                result = GetDate(itemX).CompareTo(GetDate(itemY))
            Else
                result = String.Compare(GetText(itemX), GetText(itemY))
            End If

            ' Only Descending flips the result; Ascending and None both keep it as computed.
            If (order = SortOrder.Descending) Then
                result *= -1
            End If

            Return result
        End Function

        ''' <summary>
        ''' A row with too few subitems reads as an empty string, so short rows sort as blank
        ''' instead of raising an index error.
        ''' </summary>
        Private Function GetText(ByVal item As ListViewItem) As String
            If (item.SubItems.Count <= column) Then
                Return ""
            Else
                Return item.SubItems(column).Text
            End If
        End Function

        ''' <summary>
        ''' Empty or unparseable text becomes 0, so such rows sort together with genuine zeros.
        ''' </summary>
        Private Function GetNumber(ByVal item As ListViewItem) As Integer
            Dim result As Integer

            If (Integer.TryParse(GetText(item), result)) Then
                Return result
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Unparseable text becomes Date.MinValue, which places such rows before every real date in
        ''' ascending order. Date.TryParse follows the current culture's date formats.
        ''' </summary>
        Private Function GetDate(ByVal item As ListViewItem) As Date
            Dim result As Date

            If (Date.TryParse(GetText(item), result)) Then
                Return result
            Else
                Return Date.MinValue
            End If
        End Function
    End Class

#Region "Standards"

    ''' <summary>
    ''' Holds one limit as a value plus an Enabled flag, and each Standard_ structure below has this
    ''' same layout. Because these are structures, SetAndEnable changes only the instance it is
    ''' called on. Calling it on a copy, such as a local variable or a property result, leaves the
    ''' original untouched.
    ''' </summary>
    Public Structure Standard_LengthInKm
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure

    Public Structure Standard_SpliceLoss
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_ConnectorLoss
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_LinkLossAt850
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_LinkLossAt1300
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_LinkLossAt1310
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_LinkLossAt1490
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_LinkLossAt1550
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_LinkLossAt1625
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_AttenuationAt850
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_AttenuationAt1300
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_AttenuationAt1310
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_AttenuationAt1490
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_AttenuationAt1550
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    Public Structure Standard_AttenuationAt1625
        Public Enabled As Boolean
        Public Value As Double
        Public Sub SetAndEnable(ByVal v As Double)
            Value = v
            Enabled = True
        End Sub
    End Structure
    ''' <summary>
    ''' Groups a named set of limits. Each limit is a structure field, so assigning one object's
    ''' field to another copies the Value and Enabled pair instead of sharing it.
    ''' </summary>
    Public Class TestStandardClass
        Public Name As String
        Public maxLength As Standard_LengthInKm
        Public maxSpliceLoss As Standard_SpliceLoss
        Public maxConnectorLoss As Standard_ConnectorLoss
        Public maxLinkLossAt850 As Standard_LinkLossAt850
        Public maxLinkLossAt1300 As Standard_LinkLossAt1300
        Public maxLinkLossAt1310 As Standard_LinkLossAt1310
        Public maxLinkLossAt1490 As Standard_LinkLossAt1490
        Public maxLinkLossAt1550 As Standard_LinkLossAt1550
        Public maxLinkLossAt1625 As Standard_LinkLossAt1625
        Public maxAttenuationAt850 As Standard_AttenuationAt850
        Public maxAttenuationAt1300 As Standard_AttenuationAt1300
        Public maxAttenuationAt1310 As Standard_AttenuationAt1310
        Public maxAttenuationAt1490 As Standard_AttenuationAt1490
        Public maxAttenuationAt1550 As Standard_AttenuationAt1550
        Public maxAttenuationAt1625 As Standard_AttenuationAt1625

        'default constructor
        Sub New()
            ' Structure fields would already be 0 and False by default, so these assignments make
            ' the starting state explicit without changing it.
            Name = ""
            maxLength.Value = 0
            maxLength.Enabled = False
            maxSpliceLoss.Value = 0
            maxSpliceLoss.Enabled = False
            maxConnectorLoss.Value = 0
            maxConnectorLoss.Enabled = False
            maxLinkLossAt850.Value = 0
            maxLinkLossAt850.Enabled = False
            maxLinkLossAt1300.Value = 0
            maxLinkLossAt1300.Enabled = False
            maxLinkLossAt1310.Value = 0
            maxLinkLossAt1310.Enabled = False
            maxLinkLossAt1490.Value = 0
            maxLinkLossAt1490.Enabled = False
            maxLinkLossAt1550.Value = 0
            maxLinkLossAt1550.Enabled = False
            maxLinkLossAt1625.Value = 0
            maxLinkLossAt1625.Enabled = False
            maxAttenuationAt850.Value = 0
            maxAttenuationAt850.Enabled = False
            maxAttenuationAt1300.Value = 0
            maxAttenuationAt1300.Enabled = False
            maxAttenuationAt1310.Value = 0
            maxAttenuationAt1310.Enabled = False
            maxAttenuationAt1490.Value = 0
            maxAttenuationAt1490.Enabled = False
            maxAttenuationAt1550.Value = 0
            maxAttenuationAt1550.Enabled = False
            maxAttenuationAt1625.Value = 0
            maxAttenuationAt1625.Enabled = False

        End Sub


        'copy constructor
        Sub New(ByVal st As TestStandardClass)

            ' st must not be Nothing. Each Value and Enabled is copied into this object's own
            ' structure fields, so later edits to either object do not affect the other. Name
            ' refers to the same string, but strings are immutable.
            Name = st.Name
            maxLength.Value = st.maxLength.Value
            maxLength.Enabled = st.maxLength.Enabled
            maxSpliceLoss.Value = st.maxSpliceLoss.Value
            maxSpliceLoss.Enabled = st.maxSpliceLoss.Enabled
            maxConnectorLoss.Value = st.maxConnectorLoss.Value
            maxConnectorLoss.Enabled = st.maxConnectorLoss.Enabled
            maxLinkLossAt850.Value = st.maxLinkLossAt850.Value
            maxLinkLossAt850.Enabled = st.maxLinkLossAt850.Enabled
            maxLinkLossAt1300.Value = st.maxLinkLossAt1300.Value
            maxLinkLossAt1300.Enabled = st.maxLinkLossAt1300.Enabled
            maxLinkLossAt1310.Value = st.maxLinkLossAt1310.Value
            maxLinkLossAt1310.Enabled = st.maxLinkLossAt1310.Enabled
            maxLinkLossAt1490.Value = st.maxLinkLossAt1490.Value
            maxLinkLossAt1490.Enabled = st.maxLinkLossAt1490.Enabled
            maxLinkLossAt1550.Value = st.maxLinkLossAt1550.Value
            maxLinkLossAt1550.Enabled = st.maxLinkLossAt1550.Enabled
            maxLinkLossAt1625.Value = st.maxLinkLossAt1625.Value
            maxLinkLossAt1625.Enabled = st.maxLinkLossAt1625.Enabled
            maxAttenuationAt850.Value = st.maxAttenuationAt850.Value
            maxAttenuationAt850.Enabled = st.maxAttenuationAt850.Enabled
            maxAttenuationAt1300.Value = st.maxAttenuationAt1300.Value
            maxAttenuationAt1300.Enabled = st.maxAttenuationAt1300.Enabled
            maxAttenuationAt1310.Value = st.maxAttenuationAt1310.Value
            maxAttenuationAt1310.Enabled = st.maxAttenuationAt1310.Enabled
            maxAttenuationAt1490.Value = st.maxAttenuationAt1490.Value
            maxAttenuationAt1490.Enabled = st.maxAttenuationAt1490.Enabled
            maxAttenuationAt1550.Value = st.maxAttenuationAt1550.Value
            maxAttenuationAt1550.Enabled = st.maxAttenuationAt1550.Enabled
            maxAttenuationAt1625.Value = st.maxAttenuationAt1625.Value
            maxAttenuationAt1625.Enabled = st.maxAttenuationAt1625.Enabled


        End Sub

        ''' <summary>
        ''' Compares every field, Enabled flags and Values alike. Two standards with the same limit
        ''' disabled still differ if the unused Values differ: maxLength disabled with 0 against
        ''' maxLength disabled with 5 gives False. The Is Nothing tests are reference checks, so
        ''' they do not call this operator recursively.
        ''' </summary>
        Public Shared Operator =(ByVal S1 As TestStandardClass, ByVal S2 As TestStandardClass) As Boolean
            If S1 Is Nothing And S2 Is Nothing Then
                Return True
            ElseIf S1 Is Nothing Then
                Return False
            ElseIf S2 Is Nothing Then
                Return False
            End If


            If S1.Name <> S2.Name Then Return False
            If S1.maxAttenuationAt850.Enabled <> S2.maxAttenuationAt850.Enabled Then Return False
            If S1.maxAttenuationAt850.Value <> S2.maxAttenuationAt850.Value Then Return False
            If S1.maxAttenuationAt1300.Enabled <> S2.maxAttenuationAt1300.Enabled Then Return False
            If S1.maxAttenuationAt1300.Value <> S2.maxAttenuationAt1300.Value Then Return False
            If S1.maxAttenuationAt1310.Enabled <> S2.maxAttenuationAt1310.Enabled Then Return False
            If S1.maxAttenuationAt1310.Value <> S2.maxAttenuationAt1310.Value Then Return False
            If S1.maxAttenuationAt1490.Enabled <> S2.maxAttenuationAt1490.Enabled Then Return False
            If S1.maxAttenuationAt1490.Value <> S2.maxAttenuationAt1490.Value Then Return False
            If S1.maxAttenuationAt1550.Enabled <> S2.maxAttenuationAt1550.Enabled Then Return False
            If S1.maxAttenuationAt1550.Value <> S2.maxAttenuationAt1550.Value Then Return False
            If S1.maxAttenuationAt1625.Enabled <> S2.maxAttenuationAt1625.Enabled Then Return False
            If S1.maxAttenuationAt1625.Value <> S2.maxAttenuationAt1625.Value Then Return False
            If S1.maxLinkLossAt850.Enabled <> S2.maxLinkLossAt850.Enabled Then Return False
            If S1.maxLinkLossAt850.Value <> S2.maxLinkLossAt850.Value Then Return False
            If S1.maxLinkLossAt1300.Enabled <> S2.maxLinkLossAt1300.Enabled Then Return False
            If S1.maxLinkLossAt1300.Value <> S2.maxLinkLossAt1300.Value Then Return False
            If S1.maxLinkLossAt1310.Enabled <> S2.maxLinkLossAt1310.Enabled Then Return False
            If S1.maxLinkLossAt1310.Value <> S2.maxLinkLossAt1310.Value Then Return False
            If S1.maxLinkLossAt1490.Enabled <> S2.maxLinkLossAt1490.Enabled Then Return False
            If S1.maxLinkLossAt1490.Value <> S2.maxLinkLossAt1490.Value Then Return False
            If S1.maxLinkLossAt1550.Enabled <> S2.maxLinkLossAt1550.Enabled Then Return False
            If S1.maxLinkLossAt1550.Value <> S2.maxLinkLossAt1550.Value Then Return False
            If S1.maxLinkLossAt1625.Enabled <> S2.maxLinkLossAt1625.Enabled Then Return False
            If S1.maxLinkLossAt1625.Value <> S2.maxLinkLossAt1625.Value Then Return False
            If S1.maxLength.Enabled <> S2.maxLength.Enabled Then Return False
            If S1.maxLength.Value <> S2.maxLength.Value Then Return False
            If S1.maxSpliceLoss.Enabled <> S2.maxSpliceLoss.Enabled Then Return False
            If S1.maxSpliceLoss.Value <> S2.maxSpliceLoss.Value Then Return False
            If S1.maxConnectorLoss.Enabled <> S2.maxConnectorLoss.Enabled Then Return False
            If S1.maxConnectorLoss.Value <> S2.maxConnectorLoss.Value Then Return False

            'everything checks out
            Return True

        End Operator

        ''' <summary>
        ''' Returns exactly the negation of the = operator, checking the same fields in the same
        ''' order. A field added to the comparison in one operator must also be added to the other.
        ''' </summary>
        Public Shared Operator <>(ByVal S1 As TestStandardClass, ByVal S2 As TestStandardClass) As Boolean
            If S1 Is Nothing And S2 Is Nothing Then
                Return False
            ElseIf S1 Is Nothing Or S2 Is Nothing Then
                Return True
            End If

            If S1.Name <> S2.Name Then Return True
            If S1.maxAttenuationAt850.Enabled <> S2.maxAttenuationAt850.Enabled Then Return True
            If S1.maxAttenuationAt850.Value <> S2.maxAttenuationAt850.Value Then Return True
            If S1.maxAttenuationAt1300.Enabled <> S2.maxAttenuationAt1300.Enabled Then Return True
            If S1.maxAttenuationAt1300.Value <> S2.maxAttenuationAt1300.Value Then Return True
            If S1.maxAttenuationAt1310.Enabled <> S2.maxAttenuationAt1310.Enabled Then Return True
            If S1.maxAttenuationAt1310.Value <> S2.maxAttenuationAt1310.Value Then Return True
            If S1.maxAttenuationAt1490.Enabled <> S2.maxAttenuationAt1490.Enabled Then Return True
            If S1.maxAttenuationAt1490.Value <> S2.maxAttenuationAt1490.Value Then Return True
            If S1.maxAttenuationAt1550.Enabled <> S2.maxAttenuationAt1550.Enabled Then Return True
            If S1.maxAttenuationAt1550.Value <> S2.maxAttenuationAt1550.Value Then Return True
            If S1.maxAttenuationAt1625.Enabled <> S2.maxAttenuationAt1625.Enabled Then Return True
            If S1.maxAttenuationAt1625.Value <> S2.maxAttenuationAt1625.Value Then Return True
            If S1.maxLinkLossAt850.Enabled <> S2.maxLinkLossAt850.Enabled Then Return True
            If S1.maxLinkLossAt850.Value <> S2.maxLinkLossAt850.Value Then Return True
            If S1.maxLinkLossAt1300.Enabled <> S2.maxLinkLossAt1300.Enabled Then Return True
            If S1.maxLinkLossAt1300.Value <> S2.maxLinkLossAt1300.Value Then Return True
            If S1.maxLinkLossAt1310.Enabled <> S2.maxLinkLossAt1310.Enabled Then Return True
            If S1.maxLinkLossAt1310.Value <> S2.maxLinkLossAt1310.Value Then Return True
            If S1.maxLinkLossAt1490.Enabled <> S2.maxLinkLossAt1490.Enabled Then Return True
            If S1.maxLinkLossAt1490.Value <> S2.maxLinkLossAt1490.Value Then Return True
            If S1.maxLinkLossAt1550.Enabled <> S2.maxLinkLossAt1550.Enabled Then Return True
            If S1.maxLinkLossAt1550.Value <> S2.maxLinkLossAt1550.Value Then Return True
            If S1.maxLinkLossAt1625.Enabled <> S2.maxLinkLossAt1625.Enabled Then Return True
            If S1.maxLinkLossAt1625.Value <> S2.maxLinkLossAt1625.Value Then Return True
            If S1.maxLength.Enabled <> S2.maxLength.Enabled Then Return True
            If S1.maxLength.Value <> S2.maxLength.Value Then Return True
            If S1.maxSpliceLoss.Enabled <> S2.maxSpliceLoss.Enabled Then Return True
            If S1.maxSpliceLoss.Value <> S2.maxSpliceLoss.Value Then Return True
            If S1.maxConnectorLoss.Enabled <> S2.maxConnectorLoss.Enabled Then Return True
            If S1.maxConnectorLoss.Value <> S2.maxConnectorLoss.Value Then Return True
            'everything checks out
            Return False

        End Operator

    End Class
#End Region
#Region "File List Box"

    Public Class FileHelper

        ''' <summary>
        ''' Walks the tree depth first with an explicit stack instead of recursion, so a deep tree
        ''' cannot overflow the call stack. Returns full paths of the files in initial and in every
        ''' subdirectory it can reach. A missing, Nothing or inaccessible initial directory yields
        ''' an empty list.
        ''' </summary>
        Public Shared Function GetFilesRecursive(ByVal initial As String) As List(Of String)
            ' This list stores the results.
            Dim result As New List(Of String)

            ' This stack stores the directories to process.
            Dim stack As New Stack(Of String)

            ' Add the initial directory
            stack.Push(initial)

            ' Continue processing for each stacked directory
            Do While (stack.Count > 0)
                ' Get top directory string
                Dim dir As String = stack.Pop
                ' A failure skips only the rest of the current directory. If GetFiles fails,
                ' neither its files nor its subdirectories are included. If GetDirectories fails,
                ' its files are kept but its subdirectories are not walked.
                Try
                    ' Add all immediate file paths
                    result.AddRange(System.IO.Directory.GetFiles(dir, "*.*"))

                    ' Loop through all subdirectories and add them to the stack.
                    Dim directoryName As String
                    ' Subdirectories pushed last are popped first, so the result is grouped by
                    ' directory in reverse listing order, not sorted.
                    For Each directoryName In System.IO.Directory.GetDirectories(dir)
                        stack.Push(directoryName)
                    Next

                Catch ex As Exception
                End Try
            Loop

            ' Return the list
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Datastructure for contents of file list
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure FileListEntry
        ''' <summary>
        ''' Every field, date and pass included, is stored as text, so any numeric or date ordering
        ''' has to parse it back.
        ''' </summary>
        Public filepath As String
        Public name As String
        Public _date As String
        Public range As String
        Public wavelength As String
        Public pulsewidth As String
        Public pass As String
    End Structure

#End Region

    Public Delegate Sub HideConnectionToolTip_Delegate()

    ''' <summary>
    ''' Carries the state of a trace printout in one value: the trace, a list of strings, fonts,
    ''' layout positions and per-section flags. Assigning it copies the numbers and flags, but
    ''' trace, traceCollection and the fonts are references that the copy shares.
    ''' </summary>
    Public Structure Struct_PrintVars
        Public trace As OTDR_Trace_Class
        Public traceCollection As List(Of String)
        Public cursor As Point      'which cursor we're printing
        'fonts
        Public printFont As Font
        Public titleFont As Font
        Public subtitleFont As Font
        Public boldFont As Font

        'positions
        Public pageNumber As Integer
        Public pageWidth As Integer
        Public cellHeight As Integer    'cell height for event table
        Public eventRowPosition As Integer      'position of the event listview
        Public spaceBetweenSubtitleAndHorizontalRule As Integer
        Public xCoordinateOfSchematicImage As Integer

        'add a line for a new page
        Public printed As Struct_PrintVars_Printed

    End Structure

    ''' <summary>
    ''' One Boolean per report section. Like any structure field, each flag starts as False.
    ''' </summary>
    Public Structure Struct_PrintVars_Printed

        Public header As Boolean
        Public scopeImages As Boolean
        Public overview As Boolean
        Public LTS As Boolean
        Public eventTable As Boolean
        Public linkEvent As Boolean
        Public graph As Boolean
        Public schematic As Boolean

    End Structure

    ''' <summary>
    ''' Plays the same role as Struct_PrintVars for an LTS printout, with its own smaller set of
    ''' section flags.
    ''' </summary>
    Public Structure Struct_PrintVars_LTS
        Public fileCollection As List(Of String)
        Public file As LTS
        Public cursor As Point

        'fonts
        Public printFont As Font
        Public titleFont As Font
        Public subtitleFont As Font
        Public boldFont As Font

        'positions
        Public pageNumber As Integer
        Public pageWidth As Integer
        Public cellHeight As Integer    'cell height for event table
        Public spaceBetweenSubtitleAndHorizontalRule As Integer

        'add a line for a new page
        Public printed As Struct_PrintVars_Printed_LTS

    End Structure

    Public Structure Struct_PrintVars_Printed_LTS
        Public header As Boolean
        Public images As Boolean
        Public LTS As Boolean

    End Structure

    ''' <summary>
    ''' The second variant takes an extra Time integer after the same text and coordinate arguments.
    ''' </summary>
    Public Delegate Sub UpdateConnectionToolTip_Delegate(ByVal Text As String, ByVal x As Integer, ByVal y As Integer)
    Public Delegate Sub UpdateConnectionToolTip_Delegate2(ByVal Text As String, ByVal x As Integer, ByVal y As Integer, ByVal Time As Integer)
    Public Delegate Sub UpdateScriptTextHighlight_Delegate(ByVal TextBoxToUpdate As Object, ByVal EndOfLineIndex As Integer, ByVal BeginningOfLineIndex As Integer)

End Class

''' <summary>
''' Gives snappier responsiveness compared to serial port functions directly, especially when the serial port fails or times out, several functions
''' are optimized so that they will instantaneously recognize a serial port has failed and will not attempt to interface the serial port until
''' the failure state is removed.
''' </summary>
''' <remarks></remarks>
Public Class MySerialPort

    ''' <summary>
    ''' Starts as False in the constructor; RecieveLine is Shared and does not read it.
    ''' </summary>
    Private SerialFailed As Boolean

    ''' <summary>
    ''' Simpler to call
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        SerialFailed = False
    End Sub



    ''' <summary>
    ''' Blocking comms command, receive one line from the serial port.
    ''' </summary>
    ''' <returns>null if exception</returns>
    ''' <remarks>This is the basic read function for any communications and has been updated to
    ''' return instantaneous fail states if the port has failed as to not disturb the GUI from
    ''' what is happening.  AKA - if the port broke in the SLR, you don't need to see the
    ''' program get to a point where it times out to know the port failed.  Instantly update the
    ''' GUI when problems occur.</remarks>
    Public Shared Function RecieveLine(ByRef port As IO.Ports.SerialPort)

        ' A closed port returns an empty string at once, without waiting for a timeout. port must
        ' not be Nothing, because this check sits outside the Try.
        If port.IsOpen = False Then Return ""

        ' ReadLine blocks until the port's NewLine sequence arrives or ReadTimeout elapses. Every
        ' exception, a timeout included, returns Nothing. Callers must therefore tell Nothing,
        ' meaning the read failed, apart from an empty string, meaning the port was closed or the
        ' line was empty. With no As clause, the result is typed Object.
        Try
            Return port.ReadLine()
        Catch tex As TimeoutException
            Return Nothing
        Catch iex As System.IO.IOException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
