''' <summary>
''' Screen that closes the months and the year; each month to close is handed to the month end
''' closing screen as a YearAndMonthHelper.
''' </summary>
Public Class ManageYearEndClosing
    Inherits ViewModelBase

    ''' <summary>
    ''' A participation month and its month end close record (Nothing while it is open).
    ''' </summary>
    Public Class YearAndMonthHelper
        Public Sub New(ByVal ParticipationMonth As Model.ParticipationMonth, ByVal MonthEndClose As Model.MonthEndClose)
            Me.ParticipationMonth = ParticipationMonth
            Me.MonthEndClose = MonthEndClose
        End Sub

        Public ReadOnly Property ParticipationMonth As Model.ParticipationMonth
        Public ReadOnly Property MonthEndClose As Model.MonthEndClose
    End Class
End Class
