Namespace Tormevo.Model
    ''' <summary>
    ''' Product record, as the view models read it.
    ''' </summary>
    Public Class Product
        Inherits ModelBase

        Public Property ProductType As ProductType
        Public Property Item As Item
        Public Property Notes As String
        Public Property MCHItemID As Integer
        Public Property Active As Boolean
        Public Property ReorderPoint As Integer
        Public Property LeadTime As DateTime
        Public Property ProductTypeID As Integer
        Public Property Name As String
        Public Property ManufacturerID As Integer
        Public Property Manufacturer As Manufacturer
        Public Property CAPWarehouseID As Integer
    End Class
End Namespace
