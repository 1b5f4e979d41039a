Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Dietary age category lookup item: the age band the dietary assessment questions are chosen by.
    ''' </summary>
    Public Class DietaryAgeCategory
        Inherits LookupBase

    End Class

End Namespace
