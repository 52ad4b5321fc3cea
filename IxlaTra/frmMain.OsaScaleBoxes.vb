' Keeps the OSA graph's axis ranges and pass band in step with six text boxes, and sets up state
' for printing the table. Each box's KeyUp handler calls SpanScaleOrThresholdChange. That method
' parses all six values and stops at the first that fails, marking the box red and leaving the
' graph unchanged. When all six parse, it applies the axis ranges and the pass rectangle, updates
' the table, then recalculates and redraws the graph. Editing a scale or span box also unchecks
' AutoSizeButton, while the pass boxes leave it as it is.
Imports System.Drawing.Printing
Imports System.Math
Imports System.Drawing.Imaging
Imports Ionic.Zip
Imports System.Drawing
Imports System.Windows.Forms
Imports ZedGraph
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub ScaleMinTextBox_Changed(sender As Object, e As KeyEventArgs) Handles ScaleMinTextBox.KeyUp
        AutoSizeButton.Checked = False
        SpanScaleOrThresholdChange()
    End Sub

    Public Sub ScaleMaxTextBox_Changed(sender As Object, e As KeyEventArgs) Handles ScaleMaxTextBox.KeyUp
        AutoSizeButton.Checked = False
        SpanScaleOrThresholdChange()
    End Sub

    Public Sub SpanBeginTextBox_Changed(sender As Object, e As KeyEventArgs) Handles SpanBeginTextBox.KeyUp
        AutoSizeButton.Checked = False
        SpanScaleOrThresholdChange()
    End Sub

    Public Sub SpanEndTextBox_Changed(sender As Object, e As KeyEventArgs) Handles SpanEndTextBox.KeyUp
        AutoSizeButton.Checked = False
        SpanScaleOrThresholdChange()
    End Sub

    ''' <summary>
    ''' Unlike the scale and span handlers, the threshold handlers leave AutoSizeButton unchanged.
    ''' </summary>
    Public Sub PassMinTextBox_Changed(sender As Object, e As KeyEventArgs) Handles PassMinTextBox.KeyUp
        SpanScaleOrThresholdChange()
    End Sub

    Public Sub PassMaxTextBox_Changed(sender As Object, e As KeyEventArgs) Handles PassMaxTextBox.KeyUp
        SpanScaleOrThresholdChange()
    End Sub
    Public Sub SpanScaleOrThresholdChange()

        Dim PassMin As Double
        Dim PassMax As Double
        Dim SpanBegin As Double
        Dim SpanEnd As Double
        Dim ScaleMin As Double
        Dim ScaleMax As Double

        ' The boxes are parsed in a fixed order. Empty or non-numeric text makes CType throw, so
        ' that box turns red and the method returns before later boxes are checked or recoloured.
        Try
            PassMin = CType(PassMinTextBox.Text, Double)
            PassMinTextBox.BackColor = Color.Azure
        Catch
            PassMinTextBox.BackColor = Color.Red
            Exit Sub
        End Try

        Try
            PassMax = CType(PassMaxTextBox.Text, Double)
            PassMaxTextBox.BackColor = Color.Azure
        Catch
            PassMaxTextBox.BackColor = Color.Red
            Exit Sub
        End Try


        Try
            SpanBegin = CType(SpanBeginTextBox.Text, Double)
            SpanBeginTextBox.BackColor = Color.Azure
        Catch
            SpanBeginTextBox.BackColor = Color.Red
            Exit Sub
        End Try

        Try
            SpanEnd = CType(SpanEndTextBox.Text, Double)
            SpanEndTextBox.BackColor = Color.Azure
        Catch
            SpanEndTextBox.BackColor = Color.Red
            Exit Sub
        End Try


        Try
            ScaleMin = CType(ScaleMinTextBox.Text, Double)
            ScaleMinTextBox.BackColor = Color.Azure
        Catch
            ScaleMinTextBox.BackColor = Color.Red
            Exit Sub
        End Try

        Try
            ScaleMax = CType(ScaleMaxTextBox.Text, Double)
            ScaleMaxTextBox.BackColor = Color.Azure
        Catch
            ScaleMaxTextBox.BackColor = Color.Red
            Exit Sub
        End Try


        ' Reached only when all six values parsed. A minimum above its maximum is not rejected
        ' here.
        OSA_Graph.GraphPane.YAxis.Scale.Min = ScaleMin
        OSA_Graph.GraphPane.YAxis.Scale.Max = ScaleMax

        OSA_Graph.GraphPane.XAxis.Scale.Min = SpanBegin
        OSA_Graph.GraphPane.XAxis.Scale.Max = SpanEnd

        ' The larger threshold becomes Y and the gap becomes the height, whichever box holds it.
        ' For example, PassMin -10 and PassMax -3 give Y -3 and Height 7; equal values give height
        ' 0.
        If PassMax > PassMin Then
            PassArea.Location.Y = PassMax
            PassArea.Location.Height = PassMax - PassMin
        Else
            PassArea.Location.Y = PassMin
            PassArea.Location.Height = PassMin - PassMax
        End If
        PassArea.Location.X = 0
        PassArea.Location.Width = 100

        UpdateTable()

        ' AxisChange follows the scale updates so the axes are recalculated before Refresh
        ' repaints.
        OSA_Graph.AxisChange()

        OSA_Graph.Refresh()

    End Sub

    Public Sub OSA_PrintDocument_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles OSA_PrintDocument.BeginPrint

        oStringFormat = New StringFormat
        oStringFormat.Alignment = StringAlignment.Center
        oStringFormat.LineAlignment = StringAlignment.Center
        oStringFormat.Trimming = StringTrimming.EllipsisCharacter

        ' Resets paging state so each print job starts at page 1, row 0. Each visible column
        ' counts 5 less than its width, so widths 100 and 80 give a total of 170.
        nTotalWidth = 0
        nPageNo = 1
        NewPage = True
        nRowPos = 0

        For Each oColumn As DataGridViewColumn In Table.Columns
            If oColumn.Visible Then nTotalWidth += oColumn.Width - 5
        Next

    End Sub

End Class
