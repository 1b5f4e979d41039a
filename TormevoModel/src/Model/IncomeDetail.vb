Namespace Tormevo.Model
    ''' <summary>
    ''' Income Detail record, as the view models read it.
    ''' </summary>
    Public Class IncomeDetail
        Inherits ModelBase

        Public Property IncomeFrequency As Lookup.IncomeFrequency
        Public Property HoursPerWeek As Integer?
        ''' <summary>In how many periods of IncomeFrequency a year the income is received.</summary>
        Public Property Duration As Integer
        Public Property IncomeProof As Lookup.IncomeProof
        Public Property IncomeSource As Lookup.IncomeSource
        Public Property Amount As Decimal
        ''' <summary>The ID of IncomeFrequency (0 while none is chosen).</summary>
        Public ReadOnly Property ctIncomeFrequencyID As Integer
            Get
                Return If(IncomeFrequency Is Nothing, 0, IncomeFrequency.ID)
            End Get
        End Property
    End Class
End Namespace
