Namespace Tormevo.Model
    ''' <summary>
    ''' Level Info record, as the view models read it.
    ''' </summary>
    Public Class LevelInfo
        Inherits ModelBase

        Public Property Level1 As String
        Public Property Level2 As String
        Public Property Level3 As String
        Public Property Level4 As String
        Public Property LevelInfoString As String
        Public Property Level1ID As Integer
        Public Property Level2ID As Integer
        Public Property Level3ID As Integer
        Public Property Level4ID As Integer
        Public Property IsCurrentFFY As Boolean
        Public Property FundID As Integer
        Public Property IsAvailableForOutsourcedAgency As Boolean
        Public Property ExpenseRevenueCategory As Lookup.ExpenseRevenueCategory
        Public Property ExpenseRevenueCategoryID As Integer
        Public Property FiscalYearID As Integer
        Public Property IsExpense As Boolean
    End Class
End Namespace
