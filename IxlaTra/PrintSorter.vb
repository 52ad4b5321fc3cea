''' <summary>
''' Orders two strings for sorting, reading each run of digits as a whole number so that "P2" comes
''' before "P10". Compare walks both strings with separate indexes and skips equal non-digit
''' characters. The first differing character decides by its UTF-16 code, and digit runs are
''' compared by value, with the scan going on when the values match.
''' </summary>
Public Class PrintSorter
    Implements IComparer 'Sorts Print Dialog printers alphabetically, then numerically

    Function Compare(x1 As Object, y1 As Object) As Integer Implements IComparer.Compare

        Dim x, y As String
        Dim xChar, yChar As Char
        Dim yCharList, xCharList As Char()
        Dim Index1, Index2, xTemp, yTemp As Integer

        x = CType(x1, String)
        y = CType(y1, String)

        Index1 = 0
        Index2 = 0

        Do

            ' End of text is checked before each read. Equal strings give 0, and a string that is
            ' a prefix of the other sorts after it, so "Print" follows "PrintA".
            If (Index1 > (x.Length - 1)) And (Index2 > (y.Length - 1)) Then
                Return 0
            ElseIf Index1 > (x.Length - 1) Then
                Return 1
            ElseIf Index2 > (y.Length - 1) Then
                Return -1
            End If

            xChar = x.Chars(Index1)
            yChar = y.Chars(Index2)
            Index1 += 1
            Index2 += 1

            If xChar <> yChar Or (Char.IsDigit(xChar) And Char.IsDigit(yChar)) Then

                ' Numbers are parsed as whole runs wherever both characters are digits. In "P12"
                ' against "P13", the runs read are "12" and "13".
                If (Char.IsDigit(xChar) And Char.IsDigit(yChar) = True) Then

                    xCharList = New Char() {}
                    Array.Resize(xCharList, xCharList.Length + 1)
                    xCharList(xCharList.Length - 1) = xChar

                    Do
                        If Index1 > (x.Length - 1) Then Exit Do
                        xChar = x.Chars(Index1)
                        Index1 += 1

                        If Char.IsDigit(xChar) Then
                            Array.Resize(xCharList, xCharList.Length + 1)
                            xCharList(xCharList.Length - 1) = xChar
                        Else
                            ' Steps back so the non-digit that ended the run is read again on the
                            ' next pass of the outer loop.
                            Index1 -= 1
                            Exit Do
                        End If
                    Loop

                    yCharList = New Char() {}
                    Array.Resize(yCharList, yCharList.Length + 1)
                    yCharList(yCharList.Length - 1) = yChar

                    Do
                        If Index2 > (y.Length - 1) Then Exit Do
                        yChar = y.Chars(Index2)
                        Index2 += 1

                        If Char.IsDigit(yChar) Then
                            Array.Resize(yCharList, yCharList.Length + 1)
                            yCharList(yCharList.Length - 1) = yChar
                        Else
                            Index2 -= 1
                            Exit Do
                        End If

                    Loop

                    ' A run that does not fit an Int32 parses as 0. Equal values, as in "P02"
                    ' against "P2", let the scan go on past the runs.
                    Int32.TryParse(xCharList, xTemp)
                    Int32.TryParse(yCharList, yTemp)

                    If xTemp = yTemp Then
                        'Keep comparing
                    Else
                        Exit Do

                    End If

                Else
                    ' The characters differ here, so this branch never returns 0. A digit against
                    ' a letter is also decided by code, which puts "1" (49) before "A" (65).
                    xTemp = AscW(xChar)
                    yTemp = AscW(yChar)

                    If xTemp > yTemp Then
                        Return 1
                    Else
                        Return -1

                    End If

                End If

            End If

        Loop

        ' Reached only when two digit runs differ in value. With "P2" and "P10", 2 < 10 gives -1.
        If xTemp > yTemp Then
            Return 1
        Else
            Return -1

        End If

    End Function

End Class
