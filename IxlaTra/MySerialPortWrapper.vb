Public Class MySerialPortWrapper

    Public Buffer(10000000) As Byte   ' Big enough for one full 1310nm picture plus some extra in case we need it
    Public WriteIndex As Integer

    Public Sub New()
        Array.Clear(Buffer, 0, Buffer.Length)
        WriteIndex = 0
    End Sub

    ''' <summary>
    ''' WriteIndex wraps to 0 on reaching Buffer.Length - 1, so the top slot is never written and
    ''' the oldest bytes at the start are overwritten.
    ''' </summary>
    Public Sub Add(value As Byte)

        Buffer(WriteIndex) = value
        WriteIndex += 1
        If (WriteIndex >= Buffer.Length - 1) Then WriteIndex = 0

    End Sub

    Public Sub Add(values() As Byte)

        For i As Integer = 0 To values.Length - 1
            Buffer(WriteIndex) = values(i)
            WriteIndex += 1
            ' On wrap, the rest of values is dropped, not written from 0.
            If (WriteIndex >= Buffer.Length - 1) Then WriteIndex = 0 : Exit For
        Next

    End Sub

    ''' <summary>
    ''' Reads any slot regardless of WriteIndex, so unwritten or older bytes come back as they lie.
    ''' </summary>
    Public Function Read(index As UInteger) As Byte

        Return Buffer(index)

    End Function

    Public Function Read(index As UInteger, count As UInteger) As Byte()

        ' count - 1 widens to Long, so a count of 0 yields an empty array; slots past the buffer
        ' end stay 0.
        Dim data(count - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            If index + i > Buffer.Length - 1 Then Exit For
            data(i) = Buffer(index + i)
        Next
        Return data

    End Function

    ''' <summary>
    ''' Shifts every byte above index down one; the top slot keeps its old value. Each call
    ''' allocates the whole remainder, about 10 MB for index 0.
    ''' </summary>
    Public Sub Remove(index As UInteger)

        ' Create a temporary array big enough to copy everything above the Index 
        Dim temp(Buffer.Length - index - 2) As Byte
        ' Copy all bytes above the index to the temporary array
        Array.ConstrainedCopy(Buffer, index + 1, temp, 0, temp.Length)
        ' Re-copy to the original array offset by one
        temp.CopyTo(Buffer, index)
        WriteIndex -= 1
        ' If we went negative, make sure we have no buffer overrun issues
        If WriteIndex < 0 Then WriteIndex = 0

    End Sub

    Public Sub Remove(startIndex As UInteger, endIndex As UInteger)

        ' endIndex must not be below startIndex. Removing 2 to 4 gives RemoveCount 3 and pulls
        ' byte 5 down to 2.
        Dim RemoveCount = endIndex - startIndex + 1

        ' Create a temporary array big enough to copy everything above the EndIndex 
        Dim temp(Buffer.Length - startIndex - RemoveCount - 1) As Byte
        ' Copy all bytes above the EndIndex to the temporary array
        Array.ConstrainedCopy(Buffer, endIndex + 1, temp, 0, temp.Length)
        ' Re-copy to the original array offset by one
        temp.CopyTo(Buffer, startIndex)
        WriteIndex -= RemoveCount
        ' If we went negative, make sure we have no buffer overrun issues
        If WriteIndex < 0 Then WriteIndex = 0

    End Sub

    Public Sub Clear()

        Array.Clear(Buffer, 0, Buffer.Length)
        WriteIndex = 0

    End Sub

    ''' <summary>
    ''' Returns the first start from 0 through WriteIndex inclusive; a match must end before WriteIndex,
    ''' and an empty pattern matches at 0.
    ''' </summary>
    Public Function IndexOf(SearchString As Byte()) As Integer

        Dim Match As Boolean = True
        For Index As Integer = 0 To WriteIndex
            Match = True
            For Search As Integer = 0 To SearchString.Length - 1
                If Index + Search > WriteIndex - 1 Then
                    Match = False
                    Exit For
                ElseIf Buffer(Index + Search) <> SearchString(Search) Then
                    Match = False
                    Exit For
                End If
            Next
            ' If we matched.....
            If Match Then
                IndexOf = Index
                Return IndexOf
            End If
        Next
        Return -1

    End Function

    Public Function IndexOf(SearchString As String) As Integer

        Dim Match As Boolean = True
        For Index As Integer = 0 To WriteIndex
            Match = True
            For Search As Integer = 0 To SearchString.Length - 1
                If Index + Search > WriteIndex - 1 Then
                    Match = False
                    Exit For
                ElseIf Buffer(Index + Search) <> AscW(SearchString(Search)) Then
                    Match = False
                    Exit For
                End If
            Next
            ' If we matched.....
            If Match Then
                IndexOf = Index
                Return IndexOf
            End If
        Next
        Return -1

    End Function

    Public Function GetWriteIndex() As Integer
        Return WriteIndex
    End Function

End Class
