Namespace Tormevo.Model
    ''' <summary>
    ''' Income Detail record, as the view models read it.
    ''' </summary>
    Public Class IncomeDetail
        Inherits ModelBase

        Public Property IncomeFrequency As Lookup.IncomeFrequency
        Public Property HoursPerWeek As Integer?
        Public Property Duration As String
        Public Property IncomeProof As Lookup.IncomeProof
        Public Property IncomeSource As Lookup.IncomeSource
        Public Property Amount As Decimal
        Public Property ctIncomeFrequencyID As Integer
    End Class
End Namespace
