Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Operation record, as the view models read it.
    ''' </summary>
    Public Class VendorOperation
        Inherits ModelBase

        Public Property ShoppingRadius As Integer?
        Public Property IsCompliantWithUnemployment As Boolean?
        Public Property WICSalesMoreThan50Percent As Decimal?
        Public Property NumberOfRegisters As String
        Public Property SquareFootage As String
        Public Property ActualSNAPSales As Decimal?
        Public Property ProjectedSNAPSales As Decimal?
        Public Property ActualTotalSales As Decimal?
        Public Property ProjectedTotalSales As Decimal?
        Public Property SecondaryFormulaSupplier As FormulaSupplier
        Public Property IsAuthorizedByOtherStates As Boolean
        Public Property HasScanningCapability As Boolean
        Public Property HasWICScanningCapability As Boolean
        Public Property FormulaSupplierID As Integer?
        Public Property GrocerySupplierID As Integer?
        Public Property SalesYear As String
        Public Property SecondaryGrocerySupplier As GrocerySupplier
        Public Property Percent50InveInvoAvail As Boolean?
        ''' <summary>Set by the fifty percent analysis: the store's WIC sales are more than half of its food sales.</summary>
        Public Property Percent50VendorAnalysis As Boolean

        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SaveVendorOperation(Me)
        End Sub
    End Class
End Namespace
