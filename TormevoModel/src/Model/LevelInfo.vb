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
        ''' <summary>The key of the chart row (GetLevelInfoString): the same for the same levels, whether read or built from their IDs.</summary>
        Public ReadOnly Property LevelInfoString As String
            Get
                Return GetLevelInfoString(Me)
            End Get
        End Property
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
        Public Property IsExpense As Boolean?

        ''' <summary>The ID of the code at level 1 to 4.</summary>
        Public Function GetLevelID(Level As Integer) As Integer?
            Select Case Level
                Case 1 : Return Level1ID
                Case 2 : Return Level2ID
                Case 3 : Return Level3ID
                Case Else : Return Level4ID
            End Select
        End Function

        ''' <summary>
        ''' The level codes joined with dashes, skipping the levels not set: the key of a chart row. A level set by its ID alone
        ''' (as the Add Revenue/Expense popup builds a row) takes the code stored under that ID.
        ''' </summary>
        Public Shared Function GetLevelInfoString(Info As LevelInfo) As String
            Return String.Join("-", New Level() {If(Info.Level1, StoredLevel(Info.Level1ID, AddressOf Level1.GetAllLevel1)), If(Info.Level2, StoredLevel(Info.Level2ID, AddressOf Level2.GetAllLevel2)),
                                                 If(Info.Level3, StoredLevel(Info.Level3ID, AddressOf Level3.GetAllLevel3)), If(Info.Level4, StoredLevel(Info.Level4ID, AddressOf Level4.GetAllLevel4))}.
                                    Where(Function(l) l IsNot Nothing AndAlso Not String.IsNullOrEmpty(l.Code)).Select(Function(l) l.Code))
        End Function

        ''' <summary>The level of that ID among the stored ones; Nothing when no ID is given.</summary>
        Private Shared Function StoredLevel(ID As Integer?, Stored As Func(Of IEnumerable(Of Level))) As Level
            Return If(ID.HasValue, Stored().FirstOrDefault(Function(l) l.ID = ID.Value), Nothing)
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
            Return GetLevelInfosbyFiscalYearId(FiscalYearID).Where(Function(l) Not l.IsExpense.GetValueOrDefault()).ToList()
        End Function

        ''' <summary>The current state fiscal year's chart rows that use the code at that level (a LevelInfoLevels value).</summary>
        Public Shared Function GetLevelInfosbyLevelIDforCurrentFiscalYear(Level As Integer, LevelID As Integer) As List(Of LevelInfo)
            Return DataServicesFactory.GetFinanceDataService().GetCurrentStateLevelInfos().Where(Function(l) l.GetLevelID(Level).GetValueOrDefault() = LevelID).ToList()
        End Function

        Public Shared Function GetLevelInfoCountByLevelID(FiscalYearID As Integer, Level As Integer, LevelID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Integer
            Return GetLevelInfosbyFiscalYearId(FiscalYearID).Where(Function(l) l.GetLevelID(Level).GetValueOrDefault() = LevelID AndAlso If(l.IsExpense.GetValueOrDefault(), IsExpense, IsRevenue)).Count()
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
