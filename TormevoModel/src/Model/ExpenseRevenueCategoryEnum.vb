Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the expense/revenue categories of the grants a back spend can be charged to.
    ''' </summary>
    Public Enum ExpenseRevenueCategoryEnum
        SeniorCitizen = 3
        KanCare = 4
        DDGrants = 5
    End Enum

End Namespace
