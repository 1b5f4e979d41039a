Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Formula given amount lookup item.
    ''' </summary>
    Public Class FormulaGivenAmount
        Inherits LookupBase

    End Class

End Namespace
