Namespace Tormevo.Model
    ''' <summary>
    ''' Product Type record, as the view models read it.
    ''' </summary>
    Public Class ProductType
        Inherits ModelBase

        Public Property Item As Item
        Public Property Product As Product
        Public Property DisplayOrder As Integer
        Public Property Name As String
        Public Property TypeIdentifier As String
        Public Property IsSerialized As Boolean
        Public Property IsSystem As Boolean
        Public Property CanExpire As Boolean
        Public Property IsMaintenanceRequired As Boolean
        Public Property IsReorderThresholdRequired As Boolean
        Public Property IsIssueToWicParticipant As Boolean
        Public Property IsActive As Boolean
        Public Property Notes As String
        Public Property IsBreastPump As Boolean
        Public Property IsBreastPumpSupplies As Boolean

        ''' <summary>The product types: all of them when IsAll, else the active ones.</summary>
        Public Shared Function GetProductTypesByStatus(IsAll As Boolean) As List(Of ProductType)
            Return DataServicesFactory.GetInventoryDataservice().GetProductTypes(IsAll)
        End Function

        ''' <summary>The active product types that are breast pumps.</summary>
        Public Shared Function GetProductTypesByIsBreastPump() As List(Of ProductType)
            Return GetProductTypesByStatus(False).Where(Function(t) t.IsBreastPump).ToList()
        End Function

        ''' <summary>The product type of that ID, as a list (empty when there is none).</summary>
        Public Shared Function GetProductTypesByEnum(ProductTypeID As Integer) As List(Of ProductType)
            Return GetProductTypesByStatus(True).Where(Function(t) t.ID = ProductTypeID).ToList()
        End Function

        ''' <summary>The number after the highest numeric type identifier; 0 when no type has one.</summary>
        Public Shared Function GetTheNextAvailableTypeIdentifier() As Integer
            Dim Highest As Integer = 0
            For Each t In GetProductTypesByStatus(True)
                Dim n As Integer
                If Integer.TryParse(t.TypeIdentifier, n) Then Highest = Math.Max(Highest, n)
            Next
            Return If(Highest = 0, 0, Highest + 1)
        End Function

        ''' <summary>True when no product type already has that name (case ignored).</summary>
        Public Shared Function IsProductNameAvailable(Name As String) As Boolean
            Return Not GetProductTypesByStatus(True).Any(Function(t) String.Equals(t.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Shared Sub InsertOrUpdateProductType(Type As ProductType)
            Type.ID = DataServicesFactory.GetInventoryDataservice().SaveProductType(Type)
        End Sub
    End Class
End Namespace
