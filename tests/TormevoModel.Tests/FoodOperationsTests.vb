<Collection("DataServices")>
Public Class FoodOperationsTests

    Private ReadOnly m_Client As FoodOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FoodOperationsClient)()
    End Sub

    <Fact>
    Public Sub IssuedInstrumentsAreFoundByNumberAndVoided()
        Assert.Equal("880001, 880002|880002|True 3", m_Client.IssueFindAndVoid(880001, 3))
    End Sub

End Class

''' <summary>The food instrument calls of the tests, made in the client's domain.</summary>
Public Class FoodOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Issues two instruments numbered from FirstSerial, finds the second by its number and voids it for the reason;
    ''' answers "numbers|found|voided reason".
    ''' </summary>
    Public Function IssueFindAndVoid(FirstSerial As Integer, VoidReason As Integer) As String
        Dim issued = FoodInstrument.IssueFoodInstruments(0, New List(Of FoodInstrument) From {
            New FoodInstrument With {.SerialNumber = FirstSerial, .ClinicID = 1, .FamilyID = 3301},
            New FoodInstrument With {.SerialNumber = FirstSerial + 1, .ClinicID = 1, .FamilyID = 3301}}, 0, True)
        Dim found As FoodInstrument = FoodInstrument.GetFoodInstrumentBySerialNumber(FirstSerial + 1)
        Dim voided As Boolean = FoodIssuance.VoidSelectedFoodInstruments(1, New List(Of Integer) From {found.ID}, VoidReason, Date.Today)
        Return FoodInstrument.CreateFINumberString(issued) & "|" & found.SerialNumber & "|" & voided & " " & FoodIssuance.GetFoodInstrumentVoid(found.ID).lkFIVoidReasonID
    End Function

End Class
