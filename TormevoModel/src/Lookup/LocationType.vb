Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' The kind of work location (clinic, local agency, state agency) a page needs chosen; Name is
    ''' the LocationContext name the screens compare it with.
    ''' </summary>
    Public Class LocationType
        Inherits LookupBase

    End Class

End Namespace

Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Location type lookup item: the level a page is used at (Name: Clinic, LocalAgency or
    ''' StateAgency), so the user must have chosen a location of that level to open it.
    ''' </summary>
    Public Class LocationType
        Inherits LookupBase

    End Class

End Namespace
