<Collection("DataServices")>
Public Class PrintandSignTests

    Private ReadOnly m_Client As PrintandSignClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of PrintandSignClient)()
    End Sub

    <Fact>
    Public Sub SigningIssuedFoodInstrumentsEndsTheirWaitAndCountsTheParticipation()
        Assert.Equal({"waiting True True", "signed False False 1 9392"}, m_Client.SignDelayedFoodInstrument())
    End Sub

End Class

''' <summary>The print and sign popup's model calls of the tests, made in the client's domain.</summary>
Public Class PrintandSignClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' An issued food instrument with its participation waiting for the signature, then signed: whether
    ''' the instrument waits for a signature, whether the individual has a waiting participation, and
    ''' the individual's counted participations with their month.
    ''' </summary>
    Public Function SignDelayedFoodInstrument() As String()
        Dim instrument As New FoodInstrument With {.FamilyID = 9390, .ClinicID = 1, .IssuedDate = Date.Today, .ParticipationMonthID = 9392}
        instrument.Save(1)
        Dim entries As New List(Of DelayedSignatureFoodInstrumentParticipation) From {
            New DelayedSignatureFoodInstrumentParticipation With {.FoodInstrumentID = instrument.ID, .FoodInstrument = instrument,
                .DelayedSignatureParticipation = New DelayedSignatureParticipation With {.IndividualID = 9391, .ParticipationMonthID = 9392, .ClinicID = 1}}}
        DelayedSignatureFoodInstrumentParticipation.SaveorUpdatedelayedSignatureParticipationtoFoodinstruments(entries)
        Dim state = Function(Label As String) String.Join(" ", Label, FoodIssuance.GetAllDelayedSignatureFoodInstruments().Any(Function(f) f.ID = instrument.ID),
                                                          DelayedSignatureParticipation.GetIndividualIDListWithDelayedSignatureParticipations(New List(Of Integer) From {9391}).Contains(9391))
        Dim before = state("waiting")

        Dim signature As New Signature With {.LocalFilePath = "Signature_9390.png", .DateTimeCaptured = Date.Now}
        signature.Save()
        FoodIssuance.SignFoodInstruments(signature.ID, {instrument}, DelayedSignatureParticipation.CreateDelayedSignatureParticipations(entries))
        Dim counted = DataServicesFactory.GetFoodDataService().GetParticipationsByIndividualID(9391)
        Return {before, String.Join(" ", state("signed"), counted.Count, String.Join(",", counted.Select(Function(p) p.ParticipationMonthID)))}
    End Function

End Class
