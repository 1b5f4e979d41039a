Namespace Tormevo.Model

    ''' <summary>
    ''' Inventory, outreach organizations and their sites.
    ''' </summary>
    <ServiceContract()>
    Public Interface IInventoryDataService

        ''' <summary>The physical address of the outreach organization site; Nothing when none.</summary>
        <OperationContract()>
        Function GetOutreachOrganizationSitePhysicalAddress(OutreachOrganizationSiteID As Integer) As Address

        ' b1
        ''' <summary>The item issuance of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetProductItemIssuance(ID As Integer) As ProductItemIssuance

        ''' <summary>The items issued to the family.</summary>
        <OperationContract()>
        Function GetProductItemIssuancesForFamily(FamilyID As Integer) As List(Of ProductItemIssuance)

        ''' <summary>The inventory items issued to the family and not returned.</summary>
        <OperationContract()>
        Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of ProductInventoryItemSearchResult)

    End Interface

End Namespace
