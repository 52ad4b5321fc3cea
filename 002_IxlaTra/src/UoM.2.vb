Partial Public Class UoM

    ''' <summary>
    ''' Makes thisUnit the current unit. It is kept in My.Settings.Units, which GetCurrent reads.
    ''' </summary>
    Public Shared Sub SetTo(ByVal thisUnit As Unit)
        My.Settings.Units = thisUnit
    End Sub

End Class
