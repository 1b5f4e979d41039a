''' <summary>A vendor's high-risk flag after a high-risk save and removal, and the breastfeeding mother of multiples' packages of Edit Category Maximums.</summary>
<Collection("DataServices")>
Public Class VendorFolderHighRiskAndPackagesTests

    Private ReadOnly m_Client As VendorFolderHighRiskAndPackagesClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorFolderHighRiskAndPackagesClient)()
    End Sub

    <Fact>
    Public Sub AVendorFlaggedHighRiskIsFoundAsHighRiskUntilItsRecordIsRemoved()
        Assert.Equal("True True|False False", m_Client.FlagThenRemove())
    End Sub

    <Fact>
    Public Sub EditCategoryMaximumsFindsAMotherOfMultiplesPackageAndSavesAMaximum()
        Assert.Equal("5 packages|Whole milk 3/3", m_Client.MotherOfMultiplesMaximum())
    End Sub

End Class

''' <summary>The calls of VendorFolderHighRiskAndPackagesTests, made in the client's domain.</summary>
Public Class VendorFolderHighRiskAndPackagesClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Vendor B flagged high risk with no expiry as HighRiskIndication saves it, then its record ended as HighRiskRemoval ends
    ''' it, each followed by the vendor's ResetHighRisk as the pages call it: "found by the search's High risk, flag the folder
    ''' reads (Remove High Risk offered)" after each.
    ''' </summary>
    Public Function FlagThenRemove() As String
        Dim b As New Vendor With {.Name = "Vendor B " & Guid.NewGuid().ToString(), .LocalAgencyID = 1}
        b.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                    New List(Of VendorOperationToState), False, False, New List(Of AssessmentAnswer))
        Dim state = Function() (Vendor.SearchVendors(New VendorSearchFilter With {.VendorName = b.Name, .HighRisk = True, .StartRow = 1}).Count = 1) & " " & Vendor.GetVendor(b.ID).IsHighRisk
        VendorHighRisk.InsertOrUpdateHighRisk(New VendorHighRisk With {.VendorID = b.ID, .EffectiveDate = TormevoDateTime.Now, .AssignmentComment = "Seen"})
        b.ResetHighRisk()
        Dim flagged = state()
        Dim current = VendorHighRisk.GetCurrentHighRisksByVendor(b.ID)(0)
        current.ExpirationDate = TormevoDateTime.Now
        current.RemovalComment = "Resolved"
        VendorHighRisk.InsertOrUpdateHighRisk(current)
        b.ResetHighRisk()
        Return flagged & "|" & state()
    End Function

    ''' <summary>
    ''' Edit Category Maximums for a breastfeeding mother of multiples (age category 7): the packages found for the formula
    ''' amounts it offers; the full-formula package's milk saved with a maximum one below, read back as "maximum/medical documentation".
    ''' </summary>
    Public Function MotherOfMultiplesMaximum() As String
        Dim packages = Lookup.FormulaGivenAmount.GetAllFormulaGivenAmount().Select(Function(a) FoodClassificationCalculation.GetFoodClassification(WICCategoryID.Breastfeeding, 7, a.ID, True)).Where(Function(p) p IsNot Nothing).ToList()
        Dim full = packages.Last().ID
        Dim milk = Food.GetFoodsByFoodClassificationIDMaintenanceONLY(full).First()
        Food.UpdateFoodListByFoodCategory(full, milk.GetFoodSubcategory().FoodCategoryID, milk.MaximumQuantity - 1, milk.MaximumQuantity - 1)
        milk = Food.GetFoodsByFoodClassificationIDMaintenanceONLY(full).First()
        Return packages.Count & " packages|" & milk.GetFoodSubcategory().Description & " " & milk.MaximumQuantity & "/" & milk.MedicalDocumentationQuantity
    End Function

End Class
