<Collection("DataServices")>
Public Class CertificationOperationsTests

    Private ReadOnly m_Client As CertificationOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of CertificationOperationsClient)()
    End Sub

    <Fact>
    Public Sub ApplicantCategoryCorrectionChangesTheApplication()
        Assert.Equal("True " & CInt(WicCategory.Infant), m_Client.CorrectCategory(6601, WicCategory.Child, "Infant"))
    End Sub

End Class

''' <summary>The data-correction calls of the tests, made in the client's domain.</summary>
Public Class CertificationOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>Saves an application of that category, corrects the category as UpdateApplicantCategory does; answers "success category".</summary>
    Public Function CorrectCategory(IndividualID As Integer, Saved As WicCategory, Code As String) As String
        Dim application As New Application With {.IndividualID = IndividualID, .WICCategoryID = CInt(Saved)}
        application.UpdateApplicationWithWICCategoryChangeProcess()
        Dim response = DataServicesFactory.GetCertificationDataService().UpdateDataItem(New UpdateDataItemRequest With {
            .SystemAlertID = SystemAlert.UpdateApplicantCategory, .ApplicationID = application.ID, .IndividualID = IndividualID, .String1Value = Code})
        Dim stored = DataServicesFactory.GetFamilyDataservice().GetApplicationsByIndividualID(IndividualID).Single()
        Return response.Success & " " & stored.WICCategoryID
    End Function

End Class
