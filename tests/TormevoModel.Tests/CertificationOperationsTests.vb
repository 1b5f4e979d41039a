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

    <Fact>
    Public Sub WicCategoriesAreNumberedAsTheCodeNamesThem()
        Assert.Equal("1 Pregnant|2 Breastfeeding|3 NonBreastfeeding|4 Infant|5 Child|Infant|2 12", m_Client.WicCategoryNumbering(6602))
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

    ''' <summary>
    ''' The seeded WIC categories as the screens read them: each ID with its CategoryCode where that is the WicCategory name
    ''' of the ID (UpdateApplicantCategory and EditWoman match them); the category CertificationDetail names for a stored
    ''' infant certification (WICCategoryID.Infant, Wait List Definition's infant); the food packages GenerateInvoiceEBCI
    ''' counts in its Pregnant (1) and Infant (4) lines.
    ''' </summary>
    Public Function WicCategoryNumbering(IndividualID As Integer) As String
        Dim codes = Tormevo.Model.Configuration.Current.WICCategories.Select(Function(w) w.ID & " " & If(CType(w.ID, WicCategory).ToString() = w.CategoryCode, w.CategoryCode, "?"))
        DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = IndividualID, .StartDate = Date.Today, .EndDate = Date.Today.AddMonths(6), .ctWICCategoryID = WICCategoryID.Infant})
        Dim packages = FoodClassification.GetAll()
        Return String.Join("|", codes) & "|" & New Individual With {.ID = IndividualID}.GetRecentCertificationDetails().WICCategory.Name & "|" &
            packages.Where(Function(p) p.ctWicCategoryID = 1).Count() & " " & packages.Where(Function(p) p.ctWicCategoryID = 4).Count()
    End Function

End Class
