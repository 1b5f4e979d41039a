Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Alternate funding source lookup item.
    ''' </summary>
    Public Class AlternateFundingSource
        Inherits LookupBase

    End Class

End Namespace
