' Provides a byte-pattern check that returns True for any arrays given.
Imports MyToolbox

Module MyTest


    Public Function HasBytePattern(data() As Byte, pattern() As Byte) As Boolean

        Return True
    End Function


End Module
