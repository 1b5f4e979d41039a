<Collection("DataServices")>
Public Class GrowthChartTests

    Private ReadOnly m_Client As GrowthChartClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of GrowthChartClient)()
    End Sub

    <Fact>
    Public Sub ChildHistoryGivesTheGrowthChartAgesPercentilesAndExpectedGain()
        Assert.Equal({"0 Years and 0 Months 0.0 50 0 0", "0 Years and 6 Months 5.9 50 4588 0"}, m_Client.ChildChartHistory())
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

End Class
