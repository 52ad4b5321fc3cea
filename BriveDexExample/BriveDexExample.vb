Imports System.IO

''' <summary>
''' BriveDexExample upload output: writes an OTDR upload (.tar) as a Telcordia .sor, or a
''' power-meter upload as the "Power Meter Test Report" CSV. The output may be a file or a folder.
''' </summary>
Module BriveDexExample

    Function Main(args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: BriveDexExample upload output-file-or-folder")
            Return 2
        End If

        Dim data() As Byte = File.ReadAllBytes(args(0))
        Dim output As String = args(1)

        If WELSAVO_OTDR_File.LooksLikeOTDRFile(data) Then
            Dim otdr As New WELSAVO_OTDR_File
            If Not otdr.Parse(data) Then Return Fail("the OTDR upload has no usable trace")
            output = OutputPath(output, args(0), ".sor")
            otdr.SaveAsTelcordiaFile(output)
            Console.WriteLine("OTDR {0}: {1} points, {2} events -> {3}", otdr.Name, otdr.NumDataPoints, otdr.Events.Count, output)
        ElseIf WELSAVO_PM_File.LooksLikePMFile(data) Then
            Dim pm As New WELSAVO_PM_File
            pm.Parse(data)
            output = OutputPath(output, args(0), ".csv")
            pm.SaveAsCsv(output)
            Console.WriteLine("Power meter {0}: {1} nm, {2:0.00} dBm -> {3}", pm.Name, pm.WavelengthNm, pm.MeasurementDBm, output)
        Else
            Return Fail("neither an OTDR nor a power-meter upload")
        End If
        Return 0
    End Function

    ''' <summary>A folder gets the upload's name with the new extension.</summary>
    Private Function OutputPath(output As String, upload As String, extension As String) As String
        If Directory.Exists(output) Then
            Return Path.Combine(output, Path.GetFileNameWithoutExtension(upload) & extension)
        End If
        Return output
    End Function

    Private Function Fail(message As String) As Integer
        Console.Error.WriteLine("BriveDexExample: " & message)
        Return 1
    End Function

End Module
