Namespace Tormevo.Model
    ''' <summary>
    ''' One food category of a month-end benefit summary (issued, voided or redeemed), with its
    ''' subcategories. CatQuantity counts food instruments; DecimalCatQuantity is the benefit
    ''' quantity, and the Display texts show it.
    ''' </summary>
    Public Class CatHelper
        Public Property CategoryName As String
        Public Property CatQuantity As Decimal
        Public Property DecimalCatQuantity As Decimal
        Public Property DisplayOfCatQuantity As String
        Public Property SubCats As List(Of SubcatHelper)
    End Class
End Namespace
