' Carries a table's styles, position, row and column counts and size arrays; Left and Top are
' inputs, while Right and Bottom are filled in by the table's layout pass.
Option Explicit On

Public Class My_Table_Setup_Class
    Public TableHeaderStyle As My_Table_Cell_Style_Class
    Public RowHeaderStyle As My_Table_Cell_Style_Class
    Public CellStyle As My_Table_Cell_Style_Class
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
    Public NumColumns As Integer
    Public NumRows As Integer
    Public ColumnWidths() As Integer
    Public RowHeights() As Integer

    ''' <summary>
    ''' One style object serves all three roles, so changing a field on any of them changes all
    ''' three. Defaults give one 100-pixel column and two row heights: 15 for the header and 0 for
    ''' the single row.
    ''' </summary>
    Public Sub New()
        Dim style As New My_Table_Cell_Style_Class

        TableHeaderStyle = style
        RowHeaderStyle = style
        CellStyle = style

        Left = 0
        Top = 0
        ReDim RowHeights(1)
        RowHeights(0) = 15
        NumColumns = 1
        NumRows = 1
        ReDim ColumnWidths(0)
        ColumnWidths(0) = 100
    End Sub

    ''' <summary>
    ''' The arrays are kept by reference, so width changes made by the table also show in the
    ''' caller's array; ColumnWidths needs NumColumns entries and RowHeights NumRows + 1.
    ''' </summary>
    Public Sub New(ByVal TableHeaderStyle As My_Table_Cell_Style_Class, ByVal RowHeaderStyle As My_Table_Cell_Style_Class, ByVal CellStyle As My_Table_Cell_Style_Class, ByVal Left As Integer, ByVal Top As Integer, ByVal NumColumns As Integer, ByVal NumRows As Integer, ByVal ColumnWidths() As Integer, ByVal RowHeights() As Integer)
        Me.TableHeaderStyle = TableHeaderStyle
        Me.RowHeaderStyle = RowHeaderStyle
        Me.CellStyle = CellStyle

        Me.Left = Left
        Me.Top = Top
        Me.RowHeights = RowHeights
        Me.NumColumns = NumColumns
        Me.NumRows = NumRows
        Me.ColumnWidths = ColumnWidths
    End Sub

    ''' <summary>
    ''' ColumnWidths is left unset here and must be assigned before a table is built from these
    ''' settings.
    ''' </summary>
    Public Sub New(ByVal TableHeaderStyle As My_Table_Cell_Style_Class, ByVal RowHeaderStyle As My_Table_Cell_Style_Class, ByVal CellStyle As My_Table_Cell_Style_Class, ByVal Left As Integer, ByVal Top As Integer, ByVal NumColumns As Integer, ByVal NumRows As Integer, ByVal RowHeights() As Integer)
        Me.TableHeaderStyle = TableHeaderStyle
        Me.RowHeaderStyle = RowHeaderStyle
        Me.CellStyle = CellStyle

        Me.Left = Left
        Me.Top = Top
        Me.RowHeights = RowHeights
        Me.NumColumns = NumColumns
        Me.NumRows = NumRows
    End Sub

    ''' <summary>
    ''' Valid only after a table layout has written Right.
    ''' </summary>
    Public ReadOnly Property Width()
        Get
            Return Right - Left
        End Get
    End Property
End Class
