''' <summary>
''' Screen on which an outsourced agency submits its expenses; the expense items it lists go to
''' the outsourced agency expense report.
''' </summary>
Public Class OutsourcedAgencyExpenseSubmittal
    Inherits ViewModelBase

    ''' <summary>
    ''' One expense of the submittal.
    ''' </summary>
    Public Class ExpenseItem
    End Class
End Class
