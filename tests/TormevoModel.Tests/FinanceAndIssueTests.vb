''' <summary>Chart of accounts code replacement and customer service issue search, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class FinanceAndIssueTests

    Private ReadOnly m_Client As FinanceAndIssueClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FinanceAndIssueClient)()
    End Sub

    <Fact>
    Public Sub ReplacingALevelCodeTouchesOnlyTheChosenSide()
        ' Two rows in fiscal year 7 share level 2 code 5, one flagged expense and one not.
        m_Client.SaveLevelInfo(7, True, 5)
        m_Client.SaveLevelInfo(7, False, 5)

        ' Code 5 is replaced with 9 only on the expense side. The call returns True here because a
        ' matching row exists.
        Assert.True(m_Client.ReplaceLevel2Code(7, 5, 9, IsExpense:=True, IsRevenue:=False))

        ' The expense row now carries code 9, while the non-expense row still counts under code 5.
        Assert.Equal(1, LevelCount(9, True, True))
        Assert.Equal(1, LevelCount(5, False, True))
        ' Repeating the same replacement returns False once no expense row with code 5 is left.
        Assert.False(m_Client.ReplaceLevel2Code(7, 5, 9, IsExpense:=True, IsRevenue:=False))
    End Sub

    ''' <summary>
    ''' This helper fixes fiscal year 7 and level 2, so each assertion only varies the code and the
    ''' side flags.
    ''' </summary>
    Private Function LevelCount(CodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Integer
        Return m_Client.Level2Count(7, CodeID, IsExpense, IsRevenue)
    End Function

    <Fact>
    Public Sub IssueSearchFiltersByTypeAndPages()
        Dim first = m_Client.SaveIssue(1)
        Dim second = m_Client.SaveIssue(1)
        ' An issue of type 2 is added so the type filter has something to exclude.
        m_Client.SaveIssue(2)

        Assert.Equal(2, m_Client.IssueCount(1))
        ' Starting at record 2 with one record per page returns only the second issue of type 1,
        ' so StartRecord counts from 1.
        Assert.Equal({second}, m_Client.SearchIssues(1, StartRecord:=2, RecordsPerPage:=1))
        ' A page size of 0 returns every match, here both issues in the order they were saved.
        Assert.Equal({first, second}, m_Client.SearchIssues(1, StartRecord:=1, RecordsPerPage:=0))
    End Sub

End Class

''' <summary>The calls of FinanceAndIssueTests, made in the client's domain.</summary>
Public Class FinanceAndIssueClient
    Inherits MarshalByRefObject

    Public Sub SaveLevelInfo(FiscalYearID As Integer, IsExpense As Boolean, Level2ID As Integer)
        Call New LevelInfo With {.FiscalYearID = FiscalYearID, .IsExpense = IsExpense, .Level2ID = Level2ID}.Save()
    End Sub

    Public Function ReplaceLevel2Code(FiscalYearID As Integer, ExistingID As Integer, ReplaceID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Boolean
        ' The literal 2 chooses the chart level whose code is replaced, the same level Level2Count
        ' counts.
        Return LevelInfo.UpdateLevelInfoWithReplacedCode(FiscalYearID, 2, ExistingID, ReplaceID, IsExpense, IsRevenue)
    End Function

    Public Function Level2Count(FiscalYearID As Integer, CodeID As Integer, IsExpense As Boolean, IsRevenue As Boolean) As Integer
        Return LevelInfo.GetLevelInfoCountByLevelID(FiscalYearID, 2, CodeID, IsExpense, IsRevenue)
    End Function

    Public Function SaveIssue(TypeID As Integer) As Integer
        ' The issue's ID is read from the object that InsertOrUpdateCustomerServiceIssue returns.
        Return CustomerServiceIssue.InsertOrUpdateCustomerServiceIssue(New CustomerServiceIssue With {.lkCustomerServiceIssueTypeID = TypeID}).ID
    End Function

    Public Function IssueCount(TypeID As Integer) As Integer
        Return CustomerServiceIssue.GetCustomerServiceIssueCount(New CustomerServiceIssueSearchCriteria With {.IssueTypeID = TypeID})
    End Function

    Public Function SearchIssues(TypeID As Integer, StartRecord As Integer, RecordsPerPage As Integer) As Integer()
        Dim c As New CustomerServiceIssueSearchCriteria With {.IssueTypeID = TypeID, .StartRecord = StartRecord, .RecordsPerPage = RecordsPerPage}
        Return CustomerServiceIssue.SearchCustomerServiceIssue(c).Select(Function(i) i.ID).ToArray()
    End Function

End Class
