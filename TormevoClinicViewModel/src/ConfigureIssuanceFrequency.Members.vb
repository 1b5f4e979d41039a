''' <summary>
''' The month count that the food preparation screens loop over.
''' </summary>
Partial Public Class ConfigureIssuanceFrequency

    ''' <summary>Number of months of the selected issuance frequency.</summary>
    Public ReadOnly Property Value As Integer
        Get
            Return SelectedIssuanceFrequency.IssuanceFrequencyModel.NumberOfMonths
        End Get
    End Property

End Class
