<Collection("DataServices")>
Public Class GrowthChartTests

    Private ReadOnly m_Client As GrowthChartClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of GrowthChartClient)()
    End Sub

    <Fact>
    Public Sub MeasurementHistoriesGiveTheGrowthChartItsAgesPercentilesAndGains()
        Assert.Equal({"0 Years and 0 Months 0.0 50 0 0", "0 Years and 6 Months 5.9 50 4588 0"}, m_Client.ChildChartHistory())
        Assert.Equal({"26 Years and 0 Months 12 2000 160", "25 Years and 10 Months 4 -500 0"}, m_Client.PregnancyChartHistory())
    End Sub

End Class

''' <summary>The growth chart's model calls of the tests, made in the client's domain.</summary>
Public Class GrowthChartClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A boy weighed at the median at birth and at six months (no height taken); each history row's
    ''' age shown, age in months, weight-for-age percentile, expected gain (grams) and height (cm).
    ''' </summary>
    Public Function ChildChartHistory() As String()
        Dim child As New Child With {.ID = 9370, .DateOfBirth = #2025-01-01#, .Gender = Gender.Male}
        Call New Application With {.IndividualID = child.ID}.AddOrUpdateAnthropometricContact(New ChildAnthropometricContact With {.ChildID = child.ID, .MeasurementDate = #2025-07-01#, .WeightInGrams = 7934D, .IsLengthRecumbent = True})
        Call New Application With {.IndividualID = child.ID}.AddOrUpdateAnthropometricContact(New ChildAnthropometricContact With {.ChildID = child.ID, .MeasurementDate = #2025-01-01#, .WeightInGrams = 3346.4D, .IsLengthRecumbent = True})
        Return child.GetAnthropometricContactHistory().Select(Function(h)
                                                                  Dim contact = CType(h.Contact, ChildAnthropometricContact)
                                                                  Return String.Join(" ", contact.AgeAtMeasurementDisplay, contact.AgeAtMeasurementInMonths.ToString("0.0"),
                                                                                     contact.WeightToAgePercentile.Value.ToString("0"), h.ExpectedWeightGain.TotalWeightInGrams.ToString("0"),
                                                                                     contact.Height.TotalCentimeters.ToString("0"))
                                                              End Function).ToArray()
    End Function

    ''' <summary>
    ''' A woman weighed before her pregnancy's LMP and twice after (once with her height); each
    ''' pregnancy history row's age shown, weeks of gestation, gain since the pre-pregnancy weight
    ''' (grams) and height (cm).
    ''' </summary>
    Public Function PregnancyChartHistory() As String()
        Dim woman As New Woman With {.ID = 9371, .DateOfBirth = #2000-03-15#}
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2025-12-01#, .Weight = New Weight(MeasurementType.Metric, 60D)})
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2026-02-01#, .Weight = New Weight(MeasurementType.Metric, 62D, 500D)})
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2026-04-01#, .Weight = New Weight(MeasurementType.Metric, 65D), .Height = New Length(MeasurementType.Metric, 160D)})
        Dim pregnancy As New Pregnancy With {.Woman = woman, .LMP = "2026-01-01", .PrePregnancyWeight = New Weight(MeasurementType.Metric, 63D)}
        Return pregnancy.GetAnthropometricContactHistory().Select(Function(h) String.Join(" ", h.Contact.AgeAtMeasurementDisplay, h.Contact.CurrentWeeksGestation,
                                                                                            If(h.Contact.IsTotalWeightGainNegative, "-", "") & h.Contact.TotalWeightGain.TotalWeightInGrams.ToString("0"),
                                                                                            h.Contact.Height.TotalCentimeters.ToString("0"))).ToArray()
    End Function

End Class
