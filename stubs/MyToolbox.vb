' Stand-in for the outside MyToolbox library, which cannot be had here: only the two extension
' methods that Class_LTS_File calls, doing the real work.
Imports System.Runtime.CompilerServices

Namespace MyToolbox

    Public Module ByteExtensions

        ''' <summary>The string's characters as ASCII bytes.</summary>
        <Extension()>
        Public Function ToByteArray_ASCII(ByVal text As String) As Byte()
            Return System.Text.Encoding.ASCII.GetBytes(text)
        End Function

        ''' <summary>True when pattern stands in data; index receives where it starts.</summary>
        <Extension()>
        Public Function HasBytePattern(ByVal data As Byte(), ByVal pattern As Byte(), ByRef index As UInteger) As Boolean
            If data Is Nothing OrElse pattern Is Nothing OrElse pattern.Length = 0 Then Return False
            For start As Integer = 0 To data.Length - pattern.Length
                Dim k As Integer = 0
                While k < pattern.Length AndAlso data(start + k) = pattern(k)
                    k += 1
                End While
                If k = pattern.Length Then
                    index = CUInt(start)
                    Return True
                End If
            Next
            Return False
        End Function

    End Module

End Namespace
