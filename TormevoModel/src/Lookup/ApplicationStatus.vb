Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Application status lookup item.
    ''' </summary>
    Public Class ApplicationStatus
        Inherits LookupBase

    End Class

End Namespace
