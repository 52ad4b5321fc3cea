Public Class LTS_Measurement
    Implements IComparable(Of LTS_Measurement)

    Public wavelength As UShort         'wavelength
    Public absolute As Double           'absolute power reading
    Public reference As Double          'reference reading
    Public relative As Double           'relative power reading
    Public relativeFlag As Boolean      'are we looking at relative power readings?
    Public hasThreshold As Boolean      'does this channel have a threshold?
    Public thresholdValue As Double     'what is the threshold value?
    Public thresholdEnabled As Boolean  'is the threshold active?
    Public passed As Boolean            'did LTS report we passed this test?

    Sub New()
        wavelength = 0
        absolute = 0
        reference = 0
        relative = 0
        relativeFlag = False
        hasThreshold = False
        thresholdValue = 0
        thresholdEnabled = False
        passed = False
    End Sub

    ''' <summary>
    ''' A Nothing other sorts after this instance. A wavelength of 0 sorts after every set
    ''' wavelength, so unset entries collect at the end of a sorted list.
    ''' </summary>
    Public Function CompareTo(other As LTS_Measurement) As Integer Implements IComparable(Of LTS_Measurement).CompareTo
        If other Is Nothing Then Return -1

        If Me.wavelength = 0 Then
            If other.wavelength = 0 Then Return 0
            Return 1
        ElseIf other.wavelength = 0 Then
            Return -1
        End If

        Return Me.wavelength.CompareTo(other.wavelength)

    End Function

End Class

Public Class LTS_Time

    Public hours As UShort      'hours time
    Public minutes As UShort    'minutes time
    Public month As UShort      'month date
    Public date_ As UShort      '"date" date
    Public year As UShort       'year date
    Public vbDateTime As Date   'visual basic date time format

    Sub New()
        hours = 0
        minutes = 0
        month = 0
        date_ = 0
        year = 0
        ' vbDateTime starts as the local time of construction, while the numeric fields start at
        ' 0, so the two disagree until they are set.
        vbDateTime = Now
    End Sub

End Class
