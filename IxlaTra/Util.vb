''' <summary>
''' Converts raw instrument values into display text and checks, and reads a directory path from
''' command-line arguments. Wavelengths arrive as integer picometers and are divided by 1000 to get
''' nanometres before they are compared or converted. The DWDM channel text depends on
''' ClampFractionToPointZeroOrPointFive to snap its result to a half channel. The four test-standard
''' lookups only recognise the six wavelengths they list. ParseFileDirectoryArgument hands its
''' chosen argument to NormalizeDirectoryArgument, which makes sure the result ends with a
''' separator.
''' </summary>
Module Util
    ''' <summary>
    ''' Each threshold is an inclusive upper bound, so 344 gives "15 Seconds" and 700 falls to "1
    ''' Minute". Any value from 5513 to 22048 reads "16 Minutes", and values above 65000 give "?".
    ''' </summary>
    Public Function GetScanTimeFromNumAverageSetting(ByVal avgSetting As Integer) As String
        'find label text out of enumerated choices to display current setting to user
        If avgSetting <= 344 Then
            Return "15 Seconds"
        ElseIf avgSetting <= 688 Then
            Return "30 Seconds"
        ElseIf avgSetting <= 1376 Then
            Return "1 Minute"
        ElseIf avgSetting <= 2752 Then
            Return "2 Minutes"
        ElseIf avgSetting <= 5512 Then
            Return "4 Minutes"
        ElseIf avgSetting <= 22048 Then
            Return "16 Minutes"
        ElseIf avgSetting <= 65000 Then
            Return "40 Minutes"
        Else
            Return "?"
        End If
    End Function

    Public Function isStandardWavelength(wavelength As Integer) As Boolean
        Dim d = wavelength / 1000
        Try
            Dim out As Integer
            ' d is a Double and is turned into a string for the parse, so only whole nanometres
            ' pass: 1310000 gives "1310" and is checked, while 1310500 gives "1310.5", fails, and
            ' returns False.
            If Integer.TryParse(d, out) = False Then
                Return False
            End If

            If out = 850 Or out = 1300 Or out = 1310 Or out = 1490 Or out = 1550 Or out = 1625 Then
                Return True
            ElseIf out = 1271 Or out = 1291 Or out = 1311 Or out = 1331 Or out = 1351 Or out = 1391 Or out = 1411 Or out = 1431 Or out = 1451 Or out = 1471 Or out = 1491 Or out = 1511 Or out = 1531 Or out = 1551 Or out = 1571 Or out = 1591 Or out = 1611 Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Works on the caller's variable in place. It truncates toward zero and then snaps the
    ''' fraction: 3.3 becomes 3.5, and a fraction of exactly 0.25 or 0.75 also goes to .5. A
    ''' negative number such as -2.3 has frac -0.3, which is below 0.25, so it becomes -2.
    ''' </summary>
    Public Sub ClampFractionToPointZeroOrPointFive(ByRef num As Double)
        Dim whole As Integer = CInt(Math.Truncate(num))
        Dim frac As Double = num - whole
        If frac = 0 OrElse frac = 0.5 Then
            'already a .0 or a .5 //
        Else
            ' A fraction above 0.75 is dropped rather than rounded up, so 3.9 becomes 3.0, not
            ' 4.0.
            If frac < 0.25 Or frac > 0.75 Then
                frac = 0
            Else
                frac = 0.5
            End If
            num = whole + frac
        End If
    End Sub

    Public Function DWDMWavelengthInPicometersToChannelAsString(wavelength As Integer) As String
        Dim d = wavelength / 1000
        ' 299792458 divided by the wavelength in nm gives the frequency in GHz. Dividing by 10 and
        ' subtracting 19000 measures it in tens of GHz above 190000 GHz. For 1550000 pm: 193414.49
        ' rounds to 193414, then 19341, minus 19000 is 341. A wavelength of 0 divides to infinity,
        ' and CInt then throws an OverflowException.
        Dim channel As Double = CInt((CInt(299792458.0 / d) / 10)) - 19000
        channel = channel / 10
        ClampFractionToPointZeroOrPointFive(channel)
        ' Continuing the example, 341 / 10 = 34.1 snaps to 34.0, and the result is returned as
        ' "34.0".
        Return Format(channel, "f1")
    End Function

    ''' <summary>
    ''' The wavelength must match one of the six values exactly, in picometers. Any other value,
    ''' including the second list in isStandardWavelength, returns False.
    ''' </summary>
    Public Function GetMaxLinkLossEnabledFromStandardByWavelength(testStandard As frmMain.TestStandardClass, wavelengthInPicometers As Integer) As Boolean
        If wavelengthInPicometers = 850000 Then
            If testStandard.maxLinkLossAt850.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1300000 Then
            If testStandard.maxLinkLossAt1300.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1310000 Then
            If testStandard.maxLinkLossAt1310.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1490000 Then
            If testStandard.maxLinkLossAt1490.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1550000 Then
            If testStandard.maxLinkLossAt1550.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1625000 Then
            If testStandard.maxLinkLossAt1625.Enabled = True Then Return True
        End If

        Return False
    End Function

    Public Function GetMaxAttenuationEnabledFromStandardByWavelength(testStandard As frmMain.TestStandardClass, wavelengthInPicometers As Integer) As Boolean
        If wavelengthInPicometers = 850000 Then
            If testStandard.maxAttenuationAt850.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1300000 Then
            If testStandard.maxAttenuationAt1300.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1310000 Then
            If testStandard.maxAttenuationAt1310.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1490000 Then
            If testStandard.maxAttenuationAt1490.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1550000 Then
            If testStandard.maxAttenuationAt1550.Enabled = True Then Return True
        ElseIf wavelengthInPicometers = 1625000 Then
            If testStandard.maxAttenuationAt1625.Enabled = True Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns 0 both when the limit is disabled and when the wavelength is not listed. Callers
    ''' need GetMaxLinkLossEnabledFromStandardByWavelength to tell those cases apart from a real
    ''' limit of 0.
    ''' </summary>
    Public Function GetMaxLinkLossFromStandardByWavelength(testStandard As frmMain.TestStandardClass, wavelengthInPicometers As Integer) As Double
        If wavelengthInPicometers = 850000 Then
            If testStandard.maxLinkLossAt850.Enabled = True Then Return testStandard.maxLinkLossAt850.Value
        ElseIf wavelengthInPicometers = 1300000 Then
            If testStandard.maxLinkLossAt1300.Enabled = True Then Return testStandard.maxLinkLossAt1300.Value
        ElseIf wavelengthInPicometers = 1310000 Then
            If testStandard.maxLinkLossAt1310.Enabled = True Then Return testStandard.maxLinkLossAt1310.Value
        ElseIf wavelengthInPicometers = 1490000 Then
            If testStandard.maxLinkLossAt1490.Enabled = True Then Return testStandard.maxLinkLossAt1490.Value
        ElseIf wavelengthInPicometers = 1550000 Then
            If testStandard.maxLinkLossAt1550.Enabled = True Then Return testStandard.maxLinkLossAt1550.Value
        ElseIf wavelengthInPicometers = 1625000 Then
            If testStandard.maxLinkLossAt1625.Enabled = True Then Return testStandard.maxLinkLossAt1625.Value
        End If

        Return 0
    End Function

    ''' <summary>
    ''' As with link loss, 0 can mean disabled or unlisted, so pair this with
    ''' GetMaxAttenuationEnabledFromStandardByWavelength.
    ''' </summary>
    Public Function GetMaxAttenuationFromStandardByWavelength(testStandard As frmMain.TestStandardClass, wavelengthInPicometers As Integer) As Double
        If wavelengthInPicometers = 850000 Then
            If testStandard.maxAttenuationAt850.Enabled = True Then Return testStandard.maxAttenuationAt850.Value
        ElseIf wavelengthInPicometers = 1300000 Then
            If testStandard.maxAttenuationAt1300.Enabled = True Then Return testStandard.maxAttenuationAt1300.Value
        ElseIf wavelengthInPicometers = 1310000 Then
            If testStandard.maxAttenuationAt1310.Enabled = True Then Return testStandard.maxAttenuationAt1310.Value
        ElseIf wavelengthInPicometers = 1490000 Then
            If testStandard.maxAttenuationAt1490.Enabled = True Then Return testStandard.maxAttenuationAt1490.Value
        ElseIf wavelengthInPicometers = 1550000 Then
            If testStandard.maxAttenuationAt1550.Enabled = True Then Return testStandard.maxAttenuationAt1550.Value
        ElseIf wavelengthInPicometers = 1625000 Then
            If testStandard.maxAttenuationAt1625.Enabled = True Then Return testStandard.maxAttenuationAt1625.Value
        End If

        Return 0
    End Function

    Public Function ParseFileDirectoryArgument(args As IList(Of String)) As String
        If args Is Nothing Then Return Nothing

        For i As Integer = 0 To args.Count - 1
            Dim currentArg = args(i)
            If String.IsNullOrEmpty(currentArg) Then Continue For

            ' Matches "-dir", "/dir", "--dir" or "/DIR" in any case, and the first such flag wins.
            ' For {"-dir", "C:\data"} the result is "C:\data\".
            If (currentArg.StartsWith("-") Or currentArg.StartsWith("/")) AndAlso String.Equals(currentArg.TrimStart("-"c, "/"c), "dir", StringComparison.OrdinalIgnoreCase) Then
                ' When the flag is the last argument, the search stops here and returns Nothing,
                ' without falling through to the single-argument rule.
                If i + 1 > args.Count - 1 Then
                    Return Nothing
                End If

                Return NormalizeDirectoryArgument(args(i + 1))
            End If
        Next

        ' With no flag present, a lone argument is treated as the directory, so {"C:\data"} gives
        ' "C:\data\". Two or more arguments without the flag give Nothing.
        If args.Count = 1 Then
            Return NormalizeDirectoryArgument(args(0))
        End If

        Return Nothing
    End Function

    Private Function NormalizeDirectoryArgument(path As String) As String
        If String.IsNullOrWhiteSpace(path) Then Return Nothing

        ' Removes outer whitespace, then every leading and trailing double quote, then whitespace
        ' again. So ' "C:\data" ' becomes C:\data, while an argument made only of quotes ends up
        ' empty.
        Dim trimmedPath = path.Trim().Trim(""""c).Trim()
        If trimmedPath.Length = 0 Then Return Nothing

        Dim separator = IO.Path.DirectorySeparatorChar.ToString()
        ' Appends the platform separator so callers can join a file name directly onto the result.
        If Not trimmedPath.EndsWith(separator) Then
            trimmedPath &= separator
        End If

        Return trimmedPath
    End Function

End Module
