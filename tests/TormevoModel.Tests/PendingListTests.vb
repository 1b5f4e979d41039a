''' <summary>
''' The assertions expect GetDaysRemaining to give 10 days for pregnant women and infants, and 20
''' days for breastfeeding women and children.
''' </summary>
Public Class PendingListTests

    <Fact>
    Public Sub PregnantWomenAndInfantsGetTenDaysOthersTwenty()
        Assert.Equal(10, AppointmentModule.GetDaysRemaining(New Woman With {.WicCategory = WicCategory.Pregnant}))
        Assert.Equal(10, AppointmentModule.GetDaysRemaining(New Child With {.WicCategory = WicCategory.Infant}))
        Assert.Equal(20, AppointmentModule.GetDaysRemaining(New Woman With {.WicCategory = WicCategory.Breastfeeding}))
        Assert.Equal(20, AppointmentModule.GetDaysRemaining(New Child With {.WicCategory = WicCategory.Child}))
    End Sub

End Class
