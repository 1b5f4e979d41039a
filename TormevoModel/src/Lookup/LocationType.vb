Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' The kind of work location (clinic, local agency, state agency) a page needs chosen; Name is
    ''' the LocationContext name the screens compare it with.
    ''' </summary>
    Public Class LocationType
        Inherits LookupBase

    End Class

End Namespace
