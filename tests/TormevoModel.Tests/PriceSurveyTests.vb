''' <summary>
''' Checks which price survey is in force for a vendor: the submitted survey with the latest
''' effective date not after the reference date. Surveys that take effect later and soft-deleted
''' surveys do not count. An unsubmitted draft is looked up separately. The test compares the IDs
''' that PriceSurveyClient answers from its calls to PriceSurvey.
''' </summary>
<Collection("DataServices")>
Public Class PriceSurveyTests

    Private ReadOnly m_Client As PriceSurveyClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of PriceSurveyClient)()
    End Sub

    <Fact>
    Public Sub CurrentSurveyIsTheLatestSubmittedOneInForceAndTheDraftIsKeptApart()
        ' Effective dates are 40 and 10 days ago and 20 days ahead, so the latest submitted survey
        ' already in force is the one from 10 days ago.
        Dim older = m_Client.Save(3101, -40, PriceSurvey.SubmittedStatusID)
        Dim latest = m_Client.Save(3101, -10, PriceSurvey.SubmittedStatusID)
        m_Client.Save(3101, 20, PriceSurvey.SubmittedStatusID)
        ' Status 0 is not the submitted status, so this survey stays a draft.
        Dim draft = m_Client.Save(3101, -5, 0)

        Assert.Equal(latest, m_Client.CurrentID(3101, Nothing))
        ' As of 20 days ago, only the survey from 40 days ago had taken effect.
        Assert.Equal(older, m_Client.CurrentID(3101, Date.Today.AddDays(-20)))
        Assert.Equal(draft, m_Client.UnsubmittedID(3101))

        m_Client.SoftDelete(latest)
        ' Once the latest survey is soft deleted, the older one is current again.
        Assert.Equal(older, m_Client.CurrentID(3101, Nothing))
    End Sub

End Class

''' <summary>The price survey calls of the tests, made in the client's domain.</summary>
Public Class PriceSurveyClient
    Inherits MarshalByRefObject

    ''' <summary>Saves a survey for the vendor taking effect that many days from today; returns its ID.</summary>
    Public Function Save(VendorID As Integer, EffectiveInDays As Integer, StatusID As Integer) As Integer
        Return PriceSurvey.SavePriceSurvey(New PriceSurvey With {.VendorID = VendorID, .EffectiveDate = Date.Today.AddDays(EffectiveInDays), .PriceSurveyStatusID = StatusID}).ID
    End Function

    Public Function CurrentID(VendorID As Integer, AsOf As Date?) As Integer
        Return PriceSurvey.GetCurrentPriceSurvey(VendorID, AsOf)?.ID
    End Function

    Public Function UnsubmittedID(VendorID As Integer) As Integer
        Return PriceSurvey.GetUnsubmittedPriceSurvey(VendorID)?.ID
    End Function

    Public Sub SoftDelete(ID As Integer)
        PriceSurvey.SoftDeletePriceSurvey(ID)
    End Sub
End Class
