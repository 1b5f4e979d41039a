Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Ethnicity lookup item.
    ''' </summary>
    Public Class Ethnicity
        Inherits LookupBase

    End Class

End Namespace
