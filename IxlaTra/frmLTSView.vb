''' <summary>
''' Shows a six-row table of absolute and relative readings and their difference for the wavelengths
''' 850, 1300, 1310, 1490, 1550 and 1625. The Load handler builds the rows and labels them.
''' LoadLTSDataFromFile then cuts each reading out of tagged text with GetParam. It turns each
''' reading into a number, with 9999 meaning unparsed, and fills the cells. The rows must exist
''' before LoadLTSDataFromFile runs, because it writes to Rows(0) through Rows(5) by index.
''' </summary>
Public Class frmLTSView


    ''' <summary>
    ''' Adds exactly six rows because LoadLTSDataFromFile writes to row indexes 0 to 5 and would
    ''' fail on a grid with fewer rows.
    ''' </summary>
    Private Sub frmLTSView_Load(sender As Object, e As EventArgs) Handles Me.Load
        DataGridView1.Rows.Add()
        DataGridView1.Rows.Add()
        DataGridView1.Rows.Add()
        DataGridView1.Rows.Add()
        DataGridView1.Rows.Add()
        DataGridView1.Rows.Add()

        ' The row header order must match the order of the row indexes used in
        ' LoadLTSDataFromFile, so 850 is row 0 and 1625 is row 5.
        DataGridView1.Rows(0).HeaderCell.Value = "850"
        DataGridView1.Rows(1).HeaderCell.Value = "1300"
        DataGridView1.Rows(2).HeaderCell.Value = "1310"
        DataGridView1.Rows(3).HeaderCell.Value = "1490"
        DataGridView1.Rows(4).HeaderCell.Value = "1550"
        DataGridView1.Rows(5).HeaderCell.Value = "1625"

        ' Runs only after the rows exist, since the loader indexes them directly.
        LoadLTSDataFromFile()

    End Sub

    ''' <summary>
    ''' Fills column 0 with the raw absolute text, column 1 with the raw relative text, and column 2
    ''' with their difference. The grid therefore needs at least three columns.
    ''' </summary>
    Public Sub LoadLTSDataFromFile()
        Dim ftext As String = ""

        ' Parsing happens only when the text holds the "[LTS]" marker. Without it, the grid keeps
        ' its empty rows.
        If ftext.IndexOf("[LTS]") <> -1 Then ' 850 1300 1310 1490 1550 1625
            ' Each value is the text between a paired opening and closing tag, units included.
            ' GetParam returns "" when a tag is missing.
            Dim Abs850 As String = GetParam(ftext, "[LTS:850:ABS]", "[/LTS:850:ABS]")
            Dim Abs1300 As String = GetParam(ftext, "[LTS:1300:ABS]", "[/LTS:1300:ABS]")
            Dim Abs1310 As String = GetParam(ftext, "[LTS:1310:ABS]", "[/LTS:1310:ABS]")
            Dim Abs1490 As String = GetParam(ftext, "[LTS:1490:ABS]", "[/LTS:1490:ABS]")
            Dim Abs1550 As String = GetParam(ftext, "[LTS:1550:ABS]", "[/LTS:1550:ABS]")
            Dim Abs1625 As String = GetParam(ftext, "[LTS:1625:ABS]", "[/LTS:1625:ABS]")
            Dim Rel850 As String = GetParam(ftext, "[LTS:850:REL]", "[/LTS:850:REL]")
            Dim Rel1300 As String = GetParam(ftext, "[LTS:1300:REL]", "[/LTS:1300:REL]")
            Dim Rel1310 As String = GetParam(ftext, "[LTS:1310:REL]", "[/LTS:1310:REL]")
            Dim Rel1490 As String = GetParam(ftext, "[LTS:1490:REL]", "[/LTS:1490:REL]")
            Dim Rel1550 As String = GetParam(ftext, "[LTS:1550:REL]", "[/LTS:1550:REL]")
            Dim Rel1625 As String = GetParam(ftext, "[LTS:1625:REL]", "[/LTS:1625:REL]")

            ' 9999 marks a value that was not parsed. The checks before column 2 compare against
            ' it, so a real reading of exactly 9999 would count as missing.
            Dim LTSDelta850 As Double = 9999
            Dim LTSDelta1300 As Double = 9999
            Dim LTSDelta1310 As Double = 9999
            Dim LTSDelta1490 As Double = 9999
            Dim LTSDelta1550 As Double = 9999
            Dim LTSDelta1625 As Double = 9999
            Dim LTSRef850 As Double = 9999
            Dim LTSRef1300 As Double = 9999
            Dim LTSRef1310 As Double = 9999
            Dim LTSRef1490 As Double = 9999
            Dim LTSRef1550 As Double = 9999
            Dim LTSRef1625 As Double = 9999

            Try
                ' An empty string leaves the 9999 marker in place.
                If Abs850.Length > 0 Then
                    ' Drops the last three characters as a unit suffix. For example, "-10.0dBm"
                    ' becomes "-10.0" and then -10.0. Text shorter than three characters makes
                    ' Substring throw, and text that is not a number makes CDbl throw. In both
                    ' cases the Catch keeps 9999.
                    LTSDelta850 = CDbl(Abs850.Substring(0, Abs850.Length - 3))
                End If
            Catch
                LTSDelta850 = 9999
            End Try
            Try
                If Abs1300.Length > 0 Then
                    LTSDelta1300 = CDbl(Abs1300.Substring(0, Abs1300.Length - 3))
                End If
            Catch
                LTSDelta1300 = 9999
            End Try
            Try
                If Abs1310.Length > 0 Then
                    LTSDelta1310 = CDbl(Abs1310.Substring(0, Abs1310.Length - 3))
                End If
            Catch
                LTSDelta1310 = 9999
            End Try
            Try
                If Abs1490.Length > 0 Then
                    LTSDelta1490 = CDbl(Abs1490.Substring(0, Abs1490.Length - 3))
                End If
            Catch
                LTSDelta1490 = 9999
            End Try
            Try
                If Abs1550.Length > 0 Then
                    LTSDelta1550 = CDbl(Abs1550.Substring(0, Abs1550.Length - 3))
                End If
            Catch
                LTSDelta1550 = 9999
            End Try
            Try
                If Abs1625.Length > 0 Then
                    LTSDelta1625 = CDbl(Abs1625.Substring(0, Abs1625.Length - 3))
                End If
            Catch
                LTSDelta1625 = 9999
            End Try

            ' The relative readings go through the same suffix-stripping parse as the absolute
            ' ones above.
            Try
                If Rel850.Length > 0 Then
                    LTSRef850 = CDbl(Rel850.Substring(0, Rel850.Length - 3))
                End If
            Catch
                LTSDelta850 = 9999
            End Try
            Try
                If Rel1300.Length > 0 Then
                    LTSRef1300 = CDbl(Rel1300.Substring(0, Rel1300.Length - 3))
                End If
            Catch
                LTSDelta1300 = 9999
            End Try
            Try
                If Rel1310.Length > 0 Then
                    LTSRef1310 = CDbl(Rel1310.Substring(0, Rel1310.Length - 3))
                End If
            Catch
                LTSDelta1310 = 9999
            End Try
            Try
                If Rel1490.Length > 0 Then
                    LTSRef1490 = CDbl(Rel1490.Substring(0, Rel1490.Length - 3))
                End If
            Catch
                LTSDelta1490 = 9999
            End Try
            Try
                If Rel1550.Length > 0 Then
                    LTSRef1550 = CDbl(Rel1550.Substring(0, Rel1550.Length - 3))
                End If
            Catch
                LTSDelta1550 = 9999
            End Try
            Try
                If Rel1625.Length > 0 Then
                    LTSRef1625 = CDbl(Rel1625.Substring(0, Rel1625.Length - 3))
                End If
            Catch
                LTSDelta1625 = 9999
            End Try

            ' The raw strings, suffix included, are shown whether or not they parsed.
            DataGridView1.Rows(0).Cells(0).Value = Abs850
            DataGridView1.Rows(0).Cells(1).Value = Rel850

            ' Reference is relative minus absolute, e.g. -3.0 - (-10.0) = 7 dBm. It is shown only
            ' when both the absolute and the relative readings parsed.
            If LTSDelta850 <> 9999 AndAlso LTSRef850 <> 9999 Then
                DataGridView1.Rows(0).Cells(2).Value = (LTSRef850 - LTSDelta850).ToString & " dBm"
            End If

            DataGridView1.Rows(1).Cells(0).Value = Abs1300
            DataGridView1.Rows(1).Cells(1).Value = Rel1300
            ' The same pattern repeats for rows 1 to 5. Each row gets its raw strings first, and
            ' column 2 is written only when both numbers parsed.
            If LTSDelta1300 <> 9999 AndAlso LTSRef1300 <> 9999 Then
                DataGridView1.Rows(1).Cells(2).Value = (LTSRef1300 - LTSDelta1300).ToString & " dBm"
            End If

            DataGridView1.Rows(2).Cells(0).Value = Abs1310
            DataGridView1.Rows(2).Cells(1).Value = Rel1310
            If LTSDelta1310 <> 9999 AndAlso LTSRef1310 <> 9999 Then
                DataGridView1.Rows(2).Cells(2).Value = (LTSRef1310 - LTSDelta1310).ToString & " dBm"
            End If

            DataGridView1.Rows(3).Cells(0).Value = Abs1490
            DataGridView1.Rows(3).Cells(1).Value = Rel1490
            If LTSDelta1490 <> 9999 AndAlso LTSRef1490 <> 9999 Then
                DataGridView1.Rows(3).Cells(2).Value = (LTSRef1490 - LTSDelta1490).ToString & " dBm"
            End If

            DataGridView1.Rows(4).Cells(0).Value = Abs1550
            DataGridView1.Rows(4).Cells(1).Value = Rel1550
            If LTSDelta1550 <> 9999 AndAlso LTSRef1550 <> 9999 Then
                DataGridView1.Rows(4).Cells(2).Value = (LTSRef1550 - LTSDelta1550).ToString & " dBm"
            End If

            DataGridView1.Rows(5).Cells(0).Value = Abs1625
            DataGridView1.Rows(5).Cells(1).Value = Rel1625
            If LTSDelta1625 <> 9999 AndAlso LTSRef1625 <> 9999 Then
                DataGridView1.Rows(5).Cells(2).Value = (LTSRef1625 - LTSDelta1625).ToString & " dBm"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the text between the first StartKey and the first EndKey. If EndKey is absent, or it
    ''' comes before the data start, the result is "".
    ''' </summary>
    Public Function GetParam(ByVal text As String, ByVal StartKey As String, ByVal EndKey As String) As String
        ' The data starts right after StartKey. With "[LTS:850:ABS]-10.0dBm[/LTS:850:ABS]", the
        ' key at index 0 has 13 characters, so the data starts at 13.
        Dim StartKeyStPos As Integer = text.IndexOf(StartKey) + StartKey.Length
        Dim StartKeyEndPos As Integer = text.IndexOf(EndKey)
        ' A missing closing tag yields "" rather than a Substring error.
        If StartKeyEndPos = -1 Then Return ""
        Dim StartKeyDataLen = StartKeyEndPos - StartKeyStPos
        ' A negative length means EndKey occurs before the end of StartKey, so "" is returned.
        If StartKeyDataLen < 0 Then Return ""
        ' In the example, the closing tag is at 21, so the length is 21 - 13 = 8 and the result is
        ' "-10.0dBm".
        Return text.Substring(StartKeyStPos, StartKeyEndPos - StartKeyStPos)
    End Function
End Class
