''' <summary>
''' Checks that saving a peer group's minimum inventory again under its ID keeps one inventory and
''' replaces its subcategory details. The count of peer groups holding a subcategory shows this. The
''' test calls VendorMinimumInventoryClient through a proxy, since the fixture creates the client in
''' its own domain and it inherits MarshalByRefObject.
''' </summary>
<Collection("DataServices")>
Public Class VendorMinimumInventoryTests

    Private ReadOnly m_Client As VendorMinimumInventoryClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorMinimumInventoryClient)()
    End Sub

    <Fact>
    Public Sub ResavingKeepsOneInventoryAndSubcategoriesCountPeerGroups()
        Dim id = m_Client.Save(0, 7701, 9901, 9902)
        ' Worked: the first save lists 9901 and 9902, and resaving under the returned ID lists
        ' only 9901. With 7702 also holding 9901, the counts must be 2 for 9901 and 0 for 9902.
        Assert.Equal(id, m_Client.Save(id, 7701, 9901))
        m_Client.Save(0, 7702, 9901)
        Assert.Equal(2, m_Client.PeerGroupsHolding(9901))
        Assert.Equal(0, m_Client.PeerGroupsHolding(9902))
    End Sub

End Class

''' <summary>The minimum inventory calls of the tests, made in the client's domain.</summary>
Public Class VendorMinimumInventoryClient
    Inherits MarshalByRefObject

    ''' <summary>Saves the peer group's inventory with one detail per subcategory, as MinimumInventoryDefinitions does; returns its ID.</summary>
    Public Function Save(ID As Integer, PeerGroupID As Integer, ParamArray SubcategoryIDs As Integer()) As Integer
        Dim inventory As New VendorMinimumInventory With {.ID = ID, .PeerGroupID = PeerGroupID,
            .VendorMinimumInventoryDetails = SubcategoryIDs.Select(Function(s) New VendorMinimumInventoryDetail With {.FoodSubCategoryID = s, .Quantity = 1}).ToList()}
        Return inventory.Save()
    End Function

    Public Function PeerGroupsHolding(FoodSubcategoryID As Integer) As Integer
        Return VendorMinimumInventory.SearchVendorPriceSurveyAndMinimumInventoryDefintion(FoodSubcategoryID)
    End Function
End Class
