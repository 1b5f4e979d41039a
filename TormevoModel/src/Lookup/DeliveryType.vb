Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Delivery type lookup item.
    ''' </summary>
    Public Class DeliveryType
        Inherits LookupBase

    End Class

End Namespace
