Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Cell phone carrier lookup item.
    ''' </summary>
    Public Class CellPhoneCarrier
        Inherits LookupBase

    End Class

End Namespace
