Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Communication preference lookup item.
    ''' </summary>
    Public Class CommunicationPreference
        Inherits LookupBase

    End Class

End Namespace
