' Lays out and paints a grid: a header cell spanning every column, a first column of row headers,
' and body cells in the remaining columns, placed from the settings' ColumnWidths and RowHeights,
' where RowHeights(0) is the header height and RowHeights(j + 1) the height of row j. Constructors
' create the cells through InitCells; later width changes from AutoSize or MatchWidth are applied
' by Resize, which moves existing cells without creating new ones. Both layout passes write Right
' and Bottom back into the shared settings and mirror them in rect, and Draw paints the last
' computed layout.
Option Explicit On

Public Class My_Table_Class
    Public tableHeader As My_Table_Cell_Class
    ''' <summary>
    ''' Indexed cells(column)(row); column 0 holds the row headers, giving NumColumns by NumRows
    ''' cells.
    ''' </summary>
    Public cells()() As My_Table_Cell_Class
    Public settings As My_Table_Setup_Class
    Public rect As Rectangle

    Public Sub New()
        settings = New My_Table_Setup_Class()
        InitCells()
    End Sub

    Public Sub New(ByVal settings As My_Table_Setup_Class)
        Me.settings = settings
        InitCells()
    End Sub

    ''' <summary>
    ''' Meaningful only after InitCells or Resize has written settings.Bottom.
    ''' </summary>
    Public ReadOnly Property Height()
        Get
            Return settings.Bottom - settings.Top
        End Get
    End Property

    Sub InitCells()
        Dim subLeft As Integer
        Dim subTop As Integer
        Dim i As Integer
        Dim j As Integer

        ' ReDim Preserve keeps cells already present, which lets InitRowHeader and InitCell carry
        ' their text into the rebuilt cells.
        ReDim Preserve cells(settings.NumColumns - 1)
        For i = 0 To settings.NumColumns - 1
            ReDim Preserve cells(i)(settings.NumRows - 1)
        Next
        InitTableHeader()

        ' init row headers
        subTop = settings.Top + settings.RowHeights(0)
        For j = 0 To settings.NumRows - 1
            InitRowHeader(cells(0)(j), subTop, settings.RowHeights(j + 1))
            subTop += settings.RowHeights(j + 1)
        Next

        ' init cells
        subLeft = settings.Left + settings.ColumnWidths(0)
        For i = 1 To settings.NumColumns - 1
            subTop = settings.Top + settings.RowHeights(0)
            For j = 0 To settings.NumRows - 1
                InitCell(cells(i)(j), subLeft, subTop, settings.ColumnWidths(i), settings.RowHeights(j + 1))
                subTop += settings.RowHeights(j + 1)
            Next
            subLeft += settings.ColumnWidths(i)
        Next

        ' adjust bottom and right coords based on size of cell array
        settings.Bottom = subTop
        settings.Right = subLeft

        rect.X = settings.Left
        rect.Y = settings.Top

        rect.Width = settings.Right - settings.Left
        rect.Height = settings.Bottom - settings.Top
    End Sub

    ''' <summary>
    ''' The header spans the sum of all column widths, e.g. widths {60, 80, 80} give a 220-pixel
    ''' header of height RowHeights(0).
    ''' </summary>
    Sub InitTableHeader()
        ' init table header
        Dim subRight As Integer = 0

        For i = 0 To settings.NumColumns - 1
            subRight += settings.ColumnWidths(i)
        Next

        ' A new cell is built either way so it takes the current style and bounds; only the text
        ' survives.
        If tableHeader Is Nothing Then
            tableHeader = New My_Table_Cell_Class("", New Rectangle(settings.Left, settings.Top, subRight, settings.RowHeights(0)), settings.TableHeaderStyle)
        Else
            tableHeader = New My_Table_Cell_Class(tableHeader.text, New Rectangle(settings.Left, settings.Top, subRight, settings.RowHeights(0)), settings.TableHeaderStyle)
        End If
    End Sub

    Sub InitRowHeader(ByRef cell As My_Table_Cell_Class, ByVal top As Integer, ByVal height As Integer)
        If cell Is Nothing Then
            cell = New My_Table_Cell_Class("", New Rectangle(settings.Left, top, settings.ColumnWidths(0), height), settings.RowHeaderStyle)
        Else
            cell = New My_Table_Cell_Class(cell.text, New Rectangle(settings.Left, top, settings.ColumnWidths(0), height), settings.RowHeaderStyle)
        End If
    End Sub

    Sub InitCell(ByRef cell As My_Table_Cell_Class, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        If cell Is Nothing Then
            cell = New My_Table_Cell_Class("", New Rectangle(left, top, width, height), settings.CellStyle)
        Else
            cell = New My_Table_Cell_Class(cell.text, New Rectangle(left, top, width, height), settings.CellStyle)
        End If
    End Sub

    ''' <summary>
    ''' texts must hold at least NumRows strings; column 0 sets the row-header texts.
    ''' </summary>
    Public Sub SetColumnTexts(ByVal column As Integer, ByVal texts() As String)
        For i = 0 To settings.NumRows - 1
            cells(column)(i).text = texts(i)
        Next
    End Sub

    ''' <summary>
    ''' Arguments come row first, while storage is indexed column first.
    ''' </summary>
    Public Sub SetCellText(ByVal row As Integer, ByVal column As Integer, ByVal text As String)
        cells(column)(row).text = text
    End Sub

    Public Sub SetHeaderText(ByVal text As String)
        tableHeader.text = text
    End Sub

    ''' <summary>
    ''' Paints the header, then every cell column by column, then two lines one pixel beyond
    ''' settings.Right and settings.Bottom.
    ''' </summary>
    Public Sub Draw(ByRef e As PaintEventArgs)
        Dim i As Integer
        Dim j As Integer

        tableHeader.Draw(e)

        For i = 0 To settings.NumColumns - 1
            For j = 0 To settings.NumRows - 1
                cells(i)(j).Draw(e)
            Next
        Next

        ' add to close off table
        e.Graphics.DrawLine(Pens.Black, settings.Right + 1, settings.Top + 1, settings.Right + 1, settings.Bottom)
        e.Graphics.DrawLine(Pens.Black, settings.Left + 1, settings.Bottom + 1, settings.Right + 1, settings.Bottom + 1)
    End Sub

    ''' <summary>
    ''' Gives both tables the wider width of each column pair, e.g. {50, 80} and {60, 70} both
    ''' become {60, 80}, then re-lays both at their current positions; differing column counts show
    ''' an error box and change nothing.
    ''' </summary>
    Public Sub MatchWidth(ByRef t2 As My_Table_Class)
        Dim t1 As My_Table_Class, w1 As Integer, w2 As Integer

        t1 = Me

        If t1.settings.NumColumns <> t2.settings.NumColumns Then
            MessageBox.Show("Error: My_Table_Class::MatchWidth - table 1 must have the same number of columns as table 2", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        For i = 0 To settings.NumColumns - 1
            w1 = t1.settings.ColumnWidths(i)
            w2 = t2.settings.ColumnWidths(i)

            If w1 >= w2 Then
                t2.settings.ColumnWidths(i) = w1
            Else
                t1.settings.ColumnWidths(i) = w2
            End If
        Next

        t1.Resize(t1.settings.Left, t1.settings.Top)
        t2.Resize(t2.settings.Left, t2.settings.Top)
    End Sub

    ''' <summary>
    ''' Sets each column to its widest text, measured on frmMain's graphics with one "O" width of
    ''' padding and at least 30 pixels; if the columns together are narrower than the padded header
    ''' text, the shortfall is shared evenly, e.g. header 200 and columns totalling 140 over 3
    ''' columns adds 20 to each. Row heights stay unchanged, and Resize then applies the widths at
    ''' left, top.
    ''' </summary>
    Public Sub AutoSize(ByVal left As Integer, ByVal top As Integer)
        Dim tW As Integer = 0
        Dim cW As Integer = 0

        Dim g As Graphics = frmMain.CreateGraphics()
        Dim f As Font = tableHeader.style.font
        Dim s As String = tableHeader.text
        Dim sz1 As SizeF = g.MeasureString(s, f)
        Dim sz2 As SizeF = g.MeasureString("O", f)
        tW = CInt(sz1.Width + sz2.Width)


        For i = 0 To settings.NumColumns - 1
            Dim w As Object = 0
            For j = 0 To settings.NumRows - 1
                s = cells(i)(j).text
                f = cells(i)(j).style.font
                sz1 = g.MeasureString(s, f)
                sz2 = g.MeasureString("O", f)
                If sz1.Width + sz2.Width > w Then
                    w = sz1.Width + sz2.Width
                End If
            Next
            If w < 30 Then w = 30
            settings.ColumnWidths(i) = CInt(w)
        Next

        For i = 0 To settings.NumColumns - 1
            cW += settings.ColumnWidths(i)
        Next

        If cW < tW Then
            ' The share is fractional and is rounded to a whole pixel when added to each integer
            ' width.
            Dim p As Object = (tW - cW) / settings.NumColumns
            For i = 0 To settings.NumColumns - 1
                settings.ColumnWidths(i) += p
            Next
        End If

        g.Dispose()
        Call Resize(left, top)
    End Sub

    ''' <summary>
    ''' Re-lays the existing cells at left, top from the current widths and heights without creating
    ''' any, so the cell array must already match NumColumns by NumRows; it follows the same order
    ''' as InitCells and updates Right, Bottom and rect the same way.
    ''' </summary>
    Public Sub Resize(ByVal left As Integer, ByVal top As Integer)

        settings.Left = left
        settings.Top = top

        Dim subLeft As Integer
        Dim subTop As Integer
        Dim w As Integer = 0


        For i = 0 To settings.NumColumns - 1
            w += settings.ColumnWidths(i)
        Next
        With tableHeader
            .Resize(New Rectangle(settings.Left, settings.Top, w, settings.RowHeights(0)))
        End With

        ' init row headers
        subTop = settings.Top + settings.RowHeights(0)

        For j = 0 To settings.NumRows - 1
            With cells(0)(j)
                .Resize(New Rectangle(settings.Left, subTop, settings.ColumnWidths(0), settings.RowHeights(j + 1)))
            End With
            subTop += settings.RowHeights(j + 1)
        Next

        ' init cells
        subLeft = settings.Left + settings.ColumnWidths(0)

        For i = 1 To settings.NumColumns - 1
            subTop = settings.Top + settings.RowHeights(0)

            For j = 0 To settings.NumRows - 1
                With cells(i)(j)
                    .Resize(New Rectangle(subLeft, subTop, settings.ColumnWidths(i), settings.RowHeights(j + 1)))
                End With
                subTop += settings.RowHeights(j + 1)
            Next

            subLeft += settings.ColumnWidths(i)
        Next

        ' adjust bottom and right coords based on size of cell array
        settings.Bottom = subTop
        settings.Right = subLeft

        rect.X = settings.Left
        rect.Y = settings.Top

        rect.Width = settings.Right - settings.Left
        rect.Height = settings.Bottom - settings.Top
    End Sub
End Class
