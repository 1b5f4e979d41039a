''' <summary>
''' Account category where Revenue is zero and Expense is one.
''' </summary>
Public Enum ChartOfAccountType
    Revenue
    Expense
End Enum
