Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the expense/revenue categories a fund is kept under.
    ''' </summary>
    Public Enum ExpenseRevenueCategoriesEnum
        Food = 1
        NSA = 2
    End Enum

End Namespace
