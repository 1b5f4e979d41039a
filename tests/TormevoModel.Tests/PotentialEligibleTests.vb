''' <summary>
''' Checks that a saved caseload eligibility data set's detail rows are filtered by their set and
''' paged largest count first. It also checks that the set is found by a search on its type and
''' date, and that deleting it takes its details along. The test holds a PotentialEligibleClient
''' created by the shared data services fixture. The client inherits MarshalByRefObject, so each
''' call it makes runs in the client's domain.
''' </summary>
<Collection("DataServices")>
Public Class PotentialEligibleTests

    Private ReadOnly m_Client As PotentialEligibleClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of PotentialEligibleClient)()
    End Sub

    <Fact>
    Public Sub DetailsAreFilteredAndPagedAndGoWithTheirDataSet()
        ' The counts are saved out of order, so it is the descending sort in PageCounts that puts
        ' 300 before 200.
        Dim id = m_Client.SaveDataSet(4, {300, 100, 200})

        Assert.Equal({300, 200}, m_Client.PageCounts(id, 0, 2))
        ' Start 2 with size 2 gives the one remaining row, 100, so StartRecord is a row offset and
        ' not a page number.
        Assert.Equal({100}, m_Client.PageCounts(id, 2, 2))
        ' One type-4 set is expected to be tracked today.
        Assert.Equal(1, m_Client.SearchCount(4))

        Assert.True(m_Client.Delete(id))
        ' The second delete of the same ID answers False, so the result tells whether anything was
        ' removed.
        Assert.False(m_Client.Delete(id))
        ' After the delete, no detail row is left under the deleted set's ID.
        Assert.Equal(0, m_Client.DetailCount(id))
        Assert.Equal(0, m_Client.SearchCount(4))
    End Sub

End Class

''' <summary>The caseload eligibility calls of the tests, made in the client's domain.</summary>
Public Class PotentialEligibleClient
    Inherits MarshalByRefObject

    ''' <summary>Saves a data set of that type tracked today with one detail row per count; returns its ID.</summary>
    Public Function SaveDataSet(TypeID As Integer, Counts As Integer()) As Integer
        ' Every detail row gets WICCategoryID 1; only Count differs between rows.
        Dim data As New PotentialEligible With {.PotentialEligibleTypeID = TypeID, .TrackingDate = Date.Today,
            .PotentialEligibleDetail = Counts.Select(Function(c) New PotentialEligibleDetail With {.Count = c, .WICCategoryID = 1}).ToList()}
        ' The ID is read after Save, so Save must assign it.
        data.Save(Nothing)
        Return data.ID
    End Function

    ''' <summary>The counts of a page of the data set's details, largest count first.</summary>
    Public Function PageCounts(ID As Integer, StartRecord As Integer, RecordCount As Integer) As Integer()
        Dim sort As New List(Of SortDescription) From {New SortDescription("Count", ComponentModel.ListSortDirection.Descending)}
        Return PotentialEligibleDetail.GetPage(StartRecord, RecordCount, sort, New PotentialEligibleDetailFilter With {.PotentialEligibleID = ID}).Select(Function(d) d.Count).ToArray()
    End Function

    Public Function DetailCount(ID As Integer) As Integer
        Return PotentialEligibleDetail.GetRecordCount(New PotentialEligibleDetailFilter With {.PotentialEligibleID = ID})
    End Function

    Public Function SearchCount(TypeID As Integer) As Integer
        ' The search runs from today to today, which is the date SaveDataSet stamps.
        Return PotentialEligible.SearchPotentialEligibleData(TypeID, Date.Today, Date.Today).Count
    End Function

    Public Function Delete(ID As Integer) As Boolean
        Return PotentialEligible.DeletePotentialEligibleData(ID)
    End Function

End Class
