Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Cell phone carrier lookup item.
    ''' </summary>
    Public Class CellPhoneCarrier
        Inherits LookupBase

        Public Property SMSGateway As String

    End Class

End Namespace
