Namespace Tormevo.Model
    ''' <summary>
    ''' YearTypeEnum values the view models compare against.
    ''' </summary>
    Public Enum YearTypeEnum
        FFY
        SFY
        CFY
        IndianaFY
        Federal
        State
        Fiscal
        FiscalYear
        Contract
        RevenueExpense
        CalendarExpense
        Unreserved
        TormevoWICPostCutover
    End Enum
End Namespace
