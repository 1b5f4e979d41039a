Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Employment status lookup item.
    ''' </summary>
    Public Class EmploymentStatus
        Inherits LookupBase

    End Class

End Namespace
