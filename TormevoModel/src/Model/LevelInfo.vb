Namespace Tormevo.Model
    ''' <summary>
    ''' Level Info record, as the view models read it.
    ''' </summary>
    Public Class LevelInfo
        Inherits ModelBase

        Public Property Level1 As Model.Level1
        Public Property Level2 As Model.Level2
        Public Property Level3 As Model.Level3
        Public Property Level4 As Model.Level4
        Public Property LevelInfoString As String
        Public Property Level1ID As Integer?
        Public Property Level2ID As Integer?
        Public Property Level3ID As Integer?
        Public Property Level4ID As Integer?
        Public Property IsCurrentFFY As Boolean
        Public Property FundID As Integer
        Public Property IsAvailableForOutsourcedAgency As Boolean
        Public Property ExpenseRevenueCategory As Lookup.ExpenseRevenueCategory
        Public Property ExpenseRevenueCategoryID As Integer
        Public Property FiscalYearID As Integer
        Public Property IsExpense As Boolean

        ''' <summary>The ID of the code at level 1 to 4.</summary>
        Public Function GetLevelID(Level As Integer) As Integer?
            Select Case Level
                Case 1 : Return Level1ID
                Case 2 : Return Level2ID
                Case 3 : Return Level3ID
                Case Else : Return Level4ID
            End Select
        End Function

        ''' <summary>The level codes joined with dashes, skipping the levels not set: the key of a chart row.</summary>
        Public Shared Function GetLevelInfoString(Info As LevelInfo) As String
            Return String.Join("-", New Level() {Info.Level1, Info.Level2, Info.Level3, Info.Level4}.Where(Function(l) l IsNot Nothing AndAlso Not String.IsNullOrEmpty(l.Code)).Select(Function(l) l.Code))
        End Function

        Public Shared Function GetLevelInfoByID(ID As Integer) As LevelInfo
            Return DataServicesFactory.GetFinanceDataService().GetLevelInfoByID(ID)
        End Function

        Public Shared Function GetLevelInfosbyFiscalYearId(FiscalYearID As Integer) As List(Of LevelInfo)
            Return DataServicesFactory.GetFinanceDataService().GetLevelInfos(FiscalYearID)
        End Function

        Public Shared Function GetLevelInfoByExpenseRevenueCategoryandFiscalyear(FiscalYearID As Integer, ExpenseRevenueCategoryID As Integer) As LevelInfo
            Return GetLevelInfosbyFiscalYearId(FiscalYearID).FirstOrDefault(Function(l) l.ExpenseRevenueCategoryID = ExpenseRevenueCategoryID)
        End Function

        Public Shared Function GetRevenueLevelInfos(FiscalYearID As Integer) As List(Of LevelInfo)
            Return GetLevelInfosbyFiscalYearId(FiscalYearID).Where(Function(l) Not l.IsExpense).ToList()
        End Function

        ''' <summary>The current state fiscal year's chart rows that use the code at that level (a LevelInfoLevels value).</summary>
        Public Shared Function GetLevelInfosbyLevelIDforCurrentFiscalYear(Level As Integer, LevelID As Integer) As List(Of LevelInfo)
            Return DataServicesFactory.GetFinanceDataService().GetCurrentStateLevelInfos().Where(Function(l) l.GetLevelID(Level).GetValueOrDefault() = LevelID).ToList()
        End Function

        Public Shared Function GetLevelInfoCountByLevelID(FiscalYearID As Integer, Level As Integer, LevelID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Integer
            Return GetLevelInfosbyFiscalYearId(FiscalYearID).Where(Function(l) l.GetLevelID(Level).GetValueOrDefault() = LevelID AndAlso If(l.IsExpense, IsExpense, IsRevenue)).Count()
        End Function

        ''' <summary>Puts the replacement code in place of the existing one at that level on the year's expense and/or revenue rows.</summary>
        Public Shared Function UpdateLevelInfoWithReplacedCode(FiscalYearID As Integer, Level As Integer, ExistingCodeID As Integer, ReplaceCodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Boolean
            Return DataServicesFactory.GetFinanceDataService().ReplaceLevelCode(FiscalYearID, Level, ExistingCodeID, ReplaceCodeID, IsExpense, IsRevenue)
        End Function

        ''' <summary>The state fiscal years before the current one that have a chart of accounts.</summary>
        Public Shared Function GetPreviousStateFiscalYears() As List(Of FiscalYear)
            Return DataServicesFactory.GetFinanceDataService().GetPreviousStateFiscalYearsWithLevelInfo()
        End Function

        Public Shared Function HasLevelInfoForStatePreviousFiscalYears() As Boolean
            Return GetPreviousStateFiscalYears().Count > 0
        End Function

        Public Shared Function DeleteLevelInfobyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteLevelInfo(ID)
        End Function

        Public Function Save() As Integer
            ID = DataServicesFactory.GetFinanceDataService().SaveLevelInfo(Me)
            Return ID
        End Function
    End Class
End Namespace
