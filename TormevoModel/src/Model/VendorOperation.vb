Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Operation record, as the view models read it.
    ''' </summary>
    Public Class VendorOperation
        Inherits ModelBase

        Public Property ShoppingRadius As String
        Public Property IsCompliantWithUnemployment As Boolean?
        Public Property WICSalesMoreThan50Percent As Decimal?
        Public Property NumberOfRegisters As String
        Public Property SquareFootage As String
        Public Property ActualSNAPSales As Decimal
        Public Property ProjectedSNAPSales As Decimal
        Public Property ActualTotalSales As Decimal
        Public Property ProjectedTotalSales As Decimal
        Public Property SecondaryFormulaSupplier As FormulaSupplier
        Public Property IsAuthorizedByOtherStates As Boolean
        Public Property HasScanningCapability As Boolean
        Public Property HasWICScanningCapability As Boolean
        Public Property FormulaSupplierID As Integer
        Public Property GrocerySupplierID As Integer
    End Class
End Namespace
