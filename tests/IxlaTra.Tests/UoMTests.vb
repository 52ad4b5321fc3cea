Public Class UoMTests

    <Fact>
    Public Sub SetToMakesTheUnitCurrentAndConvertsFromIt()
        Dim saved = UoM.GetCurrent()
        Try
            UoM.SetTo(UoM.Unit.MILES)
            Assert.Equal(UoM.Unit.MILES, UoM.GetCurrent())
            Assert.Equal(1.60934, UoM.Convert_FromCurrent_ToKilometers(1), 4)
        Finally
            UoM.SetTo(saved)
        End Try
    End Sub

End Class
