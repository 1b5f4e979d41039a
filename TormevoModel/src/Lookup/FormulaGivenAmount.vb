Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Formula given amount lookup item.
    ''' </summary>
    Public Class FormulaGivenAmount
        Inherits LookupBase

        ''' <summary>Every formula given amount, as loaded with the configuration.</summary>
        Public Shared Function GetAllFormulaGivenAmount() As IList(Of FormulaGivenAmount)
            Return Configuration.Current.FormulaGivenAmount
        End Function

    End Class

End Namespace
