Namespace Tormevo.Model
    ''' <summary>
    ''' Rebate Contract Detail record, as the view models read it.
    ''' </summary>
    Public Class RebateContractDetail
        Inherits ModelBase

        Public Property EffectiveStartDate As Date
        Public Property RebateContractID As Integer
        Public Property RebateAmount As Decimal
        Public Property WholeSaleAmount As Decimal
        Public Property FoodSubcategoryID As Integer
        Public Property UPCID As Integer
        Public Property AlgorithmID As Integer
        Public Property PackageSize As Integer
    End Class
End Namespace
