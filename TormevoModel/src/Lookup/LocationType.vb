Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Location type lookup item: the level a page is used at (Name: Clinic, LocalAgency or
    ''' StateAgency), so the user must have chosen a location of that level to open it.
    ''' </summary>
    Public Class LocationType
        Inherits LookupBase

    End Class

End Namespace
