Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' The kind of fund conversion; the conversion screen compares an item's ID with the constants.
    ''' </summary>
    Public Class FundConversionType
        Inherits LookupBase

        Public Const FoodToNSA As Integer = 1
        Public Const NSAtoFood As Integer = 2
        Public Const FMFood As Integer = 3
        Public Const TypeII As Integer = 4

    End Class

End Namespace
