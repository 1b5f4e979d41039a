''' <summary>
''' The model paths of the pages that the shell opens by name with the view model their NavPage row names:
''' what their parameterless constructors load.
''' </summary>
<Collection("DataServices")>
Public Class PagesTests

    Private ReadOnly m_Client As PagesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of PagesClient)()
    End Sub

    <Fact>
    Public Sub PregnancyPageWorksOnACopyOfTheStoredPregnancyWithItsOutcomeChildFromTheFamily()
        Assert.Equal({"2", "2", "True", "Nina"}, m_Client.PregnancyPageCopy())
    End Sub

    <Fact>
    Public Sub VendorInvestigationPageOpensTheVendorsOpenInvestigationOrTheOneOfItsID()
        Assert.Equal({"9871-open", "9871-closed"}, m_Client.VendorInvestigations(9871))
    End Sub

End Class

Public Class PagesClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A stored woman's pregnancy as PregnancyPostpartumControlVM loads it: her pregnancy from her history, joined to
    ''' her and to the outcome's child of her family, copied into the page's working copy. Returns the copy's gravida,
    ''' the stored pregnancy's gravida, whether the copy names the woman, and the outcome child's first name.
    ''' </summary>
    Public Function PregnancyPageCopy() As String()
        Dim child As New Child With {.ID = 9861, .FirstName = "Nina"}
        Dim woman As New Woman With {.FamilyID = 9860, .FirstName = "Maya", .Pregnancies = New List(Of Pregnancy) From {
            New Pregnancy With {.Gravida = 2, .DeliveryDate = #2026-03-01#, .PregnancyOutcomes = New List(Of PregnancyOutcome) From {New PregnancyOutcome With {.ChildID = child.ID}}}}}
        woman.UpdateWoman()
        Dim family As New Family With {.ID = 9860, .AllIndividuals = New List(Of Individual) From {woman, child}}
        Dim stored As Pregnancy = woman.GetPregnancyHistory().Single()
        PregnancyOutcome.ConnectWoman(stored, family, woman)
        Dim copy As New Pregnancy
        stored.CopyValues(copy)
        Return {CStr(copy.Gravida), CStr(stored.Gravida), CStr(copy.IndividualID = woman.ID AndAlso copy.Woman Is woman), copy.PregnancyOutcomes.Single().Child.FirstName}
    End Function

    ''' <summary>
    ''' A closed and an open investigation of the vendor: the case numbers of the one VendorInvestigation's parameterless
    ''' constructor opens (the vendor's open one) and of the one VendorShell.RedirectToInvestigation opens by ID.
    ''' </summary>
    Public Function VendorInvestigations(VendorID As Integer) As String()
        Dim closed As Investigation = New Investigation With {.VendorID = VendorID, .CaseNumber = VendorID & "-closed", .lkInvestigationStatusID = 2}.Save()
        Call New Investigation With {.VendorID = VendorID, .CaseNumber = VendorID & "-open", .lkInvestigationStatusID = 1}.Save()
        Return {Investigation.GetExistingOpenInvestigation(VendorID).CaseNumber, Investigation.GetInvestigation(closed.ID).CaseNumber}
    End Function

End Class
