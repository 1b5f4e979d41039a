Namespace Tormevo.Model
    ''' <summary>
    ''' Self Declared Income Range record, as the view models read it.
    ''' </summary>
    Public Class SelfDeclaredIncomeRange
        Inherits ModelBase

        Public Property MinIncome As Decimal
        Public Property MaxIncome As Decimal
    End Class
End Namespace
