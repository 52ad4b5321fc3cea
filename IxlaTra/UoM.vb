' Converts distances among five units, with the current unit kept in My.Settings.Units; SetTo and
' its Set_ helpers write that setting and GetCurrent reads it. Each Convert_ function multiplies
' its argument by the factor GetScaleFactor returns for the current unit and a fixed unit, in one
' direction or the other. Get_Printable_Suffix gives a two-letter label for display beside a
' converted value.
Partial Public Class UoM

    ''' <summary>
    ''' UNKNOWN has no branch in GetScaleFactor and prints as "??".
    ''' </summary>
    Enum Unit As Integer
        KILOMETERS
        METERS
        KILOFEET
        FEET
        MILES
        UNKNOWN
    End Enum

    ''' <summary>
    ''' The Set_ helpers cover only three units; METERS and FEET can be made current only through
    ''' SetTo.
    ''' </summary>
    Public Shared Sub Set_Kilofeet()
        SetTo(Unit.KILOFEET)
    End Sub

    Public Shared Sub Set_Kilometers()
        SetTo(Unit.KILOMETERS)
    End Sub

    Public Shared Sub Set_Miles()
        SetTo(Unit.MILES)
    End Sub

    ''' <summary>
    ''' The stored value is returned without any check that it is one of the five known units.
    ''' </summary>
    Public Shared Function GetCurrent() As Unit
        Return My.Settings.Units
    End Function

    ''' <summary>
    ''' Gives the factor that turns a distance in ConvertFrom into ConvertTo; e.g. 3 miles to
    ''' kilometers is 3 × 1.609339952468872 ≈ 4.828. Each of the 25 pairs of known units has a
    ''' branch, but a pair involving UNKNOWN leaves ScaleFactor at its default 0, so the conversion
    ''' returns 0. The two directions of a pair use separate literals, so converting a value there
    ''' and back may not give exactly the starting number.
    ''' </summary>
    Public Shared Function GetScaleFactor(ConvertFrom As Unit, ConvertTo As Unit) As Double
        Dim ScaleFactor As Double

        If ConvertFrom = Unit.KILOMETERS Then
            If ConvertTo = Unit.KILOMETERS Then
                ScaleFactor = 1
            ElseIf ConvertTo = Unit.METERS Then
                ScaleFactor = 1000
            ElseIf ConvertTo = Unit.KILOFEET Then
                ScaleFactor = 3.2808399200439453
            ElseIf ConvertTo = Unit.FEET Then
                ScaleFactor = 3280.840087890625
            ElseIf ConvertTo = Unit.MILES Then
                ScaleFactor = 0.6213709712028503
            End If

        ElseIf ConvertFrom = Unit.METERS Then
            If ConvertTo = Unit.KILOFEET Then
                ScaleFactor = 0.0032808000687509775
            ElseIf ConvertTo = Unit.FEET Then
                ScaleFactor = 3.2808001041412354
            ElseIf ConvertTo = Unit.METERS Then
                ScaleFactor = 1
            ElseIf ConvertTo = Unit.KILOMETERS Then
                ScaleFactor = 0.0010000000474974513
            ElseIf ConvertTo = Unit.MILES Then
                ScaleFactor = 0.0006213709712028503
            End If
        ElseIf ConvertFrom = Unit.KILOFEET Then
            If ConvertTo = Unit.KILOFEET Then
                ScaleFactor = 1
            ElseIf ConvertTo = Unit.FEET Then
                ScaleFactor = 1000
            ElseIf ConvertTo = Unit.METERS Then
                ScaleFactor = 304.79998779296875
            ElseIf ConvertTo = Unit.KILOMETERS Then
                ScaleFactor = 0.30480000376701355
            ElseIf ConvertTo = Unit.MILES Then
                ScaleFactor = 0.1893939971923828
            End If
        ElseIf ConvertFrom = Unit.FEET Then
            If ConvertTo = Unit.KILOFEET Then
                ScaleFactor = 0.0010000000474974513
            ElseIf ConvertTo = Unit.FEET Then
                ScaleFactor = 1
            ElseIf ConvertTo = Unit.METERS Then
                ScaleFactor = 0.30480000376701355
            ElseIf ConvertTo = Unit.KILOMETERS Then
                ScaleFactor = 0.00030479999259114265
            ElseIf ConvertTo = Unit.MILES Then
                ScaleFactor = 0.0001893940061563626
            End If
        ElseIf ConvertFrom = Unit.MILES Then
            If ConvertTo = Unit.MILES Then
                ScaleFactor = 1
            ElseIf ConvertTo = Unit.METERS Then
                ScaleFactor = 1609.3399658203125
            ElseIf ConvertTo = Unit.KILOMETERS Then
                ScaleFactor = 1.609339952468872
            ElseIf ConvertTo = Unit.KILOFEET Then
                ScaleFactor = 5.28000020980835
            ElseIf ConvertTo = Unit.FEET Then
                ScaleFactor = 5280
            End If
        End If

        Return ScaleFactor
    End Function

    ''' <summary>
    ''' Each Convert_FromCurrent function reads the setting at call time, so values converted before
    ''' and after a SetTo call are taken as being in different units.
    ''' </summary>
    Public Shared Function Convert_FromCurrent_ToKilometers(D As Double) As Double

        Return D * GetScaleFactor(GetCurrent(), Unit.KILOMETERS)

    End Function

    Public Shared Function Convert_FromCurrent_ToMeters(D As Double) As Double

        Return D * GetScaleFactor(GetCurrent(), Unit.METERS)

    End Function

    Public Shared Function Convert_FromCurrent_ToKilofeet(D As Double) As Double

        Return D * GetScaleFactor(GetCurrent(), Unit.KILOFEET)

    End Function

    Public Shared Function Convert_FromCurrent_ToFeet(D As Double) As Double

        Return D * GetScaleFactor(GetCurrent(), Unit.FEET)

    End Function

    Public Shared Function Convert_FromCurrent_ToMiles(D As Double) As Double

        Return D * GetScaleFactor(GetCurrent(), Unit.MILES)

    End Function

    ''' <summary>
    ''' For example, with FEET current, 1.5 km becomes 1.5 × 3280.840087890625 ≈ 4921.26.
    ''' </summary>
    Public Shared Function Convert_FromKilometers_ToCurrent(D As Double) As Double

        Return D * GetScaleFactor(Unit.KILOMETERS, GetCurrent())

    End Function

    ''' <summary>
    ''' Meters print as "Mt", and UNKNOWN or any value outside the enum gives "??".
    ''' </summary>
    Public Shared Function Get_Printable_Suffix(thisUnit As Unit) As String
        If thisUnit = Unit.FEET Then
            Return "Ft"
        ElseIf thisUnit = Unit.KILOFEET Then
            Return "Kf"
        ElseIf thisUnit = Unit.KILOMETERS Then
            Return "Km"
        ElseIf thisUnit = Unit.METERS Then
            Return "Mt"
        ElseIf thisUnit = Unit.MILES Then
            Return "Mi"
        Else
            Return "??"
        End If
    End Function

    ''' <summary>
    ''' Makes thisUnit the current unit. It is kept in My.Settings.Units, which GetCurrent reads.
    ''' </summary>
    Public Shared Sub SetTo(ByVal thisUnit As Unit)
        My.Settings.Units = thisUnit
    End Sub

End Class
