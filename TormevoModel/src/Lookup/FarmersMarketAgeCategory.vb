Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Farmers market age category lookup item.
    ''' </summary>
    Public Class FarmersMarketAgeCategory
        Inherits LookupBase

    End Class

End Namespace
