''' <summary>
''' The model paths of the popups with parameters that their pages now hold.
''' </summary>
<Collection("DataServices")>
Public Class HeldParameterPopupsTests

    Private ReadOnly m_Client As HeldParameterPopupsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of HeldParameterPopupsClient)()
    End Sub

    <Fact>
    Public Sub InvestigationClosedAsTheClosePopupDoesIsNoLongerTheVendorsOpenCase()
        Assert.Equal(Tuple.Create(True, Date.Today, 4851), m_Client.CloseInvestigation(9881))
    End Sub

End Class

Public Class HeldParameterPopupsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Opens a case of the vendor and closes it as VendorInvestigation's InvestigationClosePopup does (today, the first
    ''' assessment the popup lists, the user). Returns (whether the vendor has no open case left, the stored case's
    ''' closed date and assessment).
    ''' </summary>
    Public Function CloseInvestigation(VendorID As Integer) As Tuple(Of Boolean, Date, Integer)
        Dim opened As Investigation = New Investigation With {.VendorID = VendorID, .OpenedDate = Date.Today, .lkInvestigationStatusID = 1}.Save()
        Dim shown As Investigation = Investigation.GetExistingOpenInvestigation(VendorID)
        shown.ClosedDate = Date.Today
        shown.ctInvestigationAssessmentID = Configuration.Current.InvestigationAssessments.First().ID
        shown.ClosedByAppUserID = 1
        shown.Save()
        Dim stored As Investigation = Investigation.GetInvestigation(opened.ID)
        Return Tuple.Create(Investigation.GetExistingOpenInvestigation(VendorID) Is Nothing, stored.ClosedDate, stored.ctInvestigationAssessmentID)
    End Function

End Class
