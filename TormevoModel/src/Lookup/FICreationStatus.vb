Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' FI creation status lookup item.
    ''' </summary>
    Public Class FICreationStatus
        Inherits LookupBase

    End Class

End Namespace
