Namespace Tormevo.Model

    ''' <summary>
    ''' Communication delivery type record, as the view models read it.
    ''' </summary>
    Public Class CommunicationDeliveryType
        Inherits ModelBase

    End Class

End Namespace
