<Collection("DataServices")>
Public Class UpcTests

    Private ReadOnly m_Client As UpcClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of UpcClient)()
    End Sub

    <Fact>
    Public Sub SearchMatchesByPartOfTheDescriptionAndPagesInSortOrder()
        Assert.Equal("s7-C s7-B|3", m_Client.Search("zzs7 Milk", 0, 2))
        Assert.Equal("s7-A|3", m_Client.Search("zzs7 milk", 2, 2))
    End Sub

End Class

''' <summary>The UPC calls of the tests, made in the client's domain.</summary>
Public Class UpcClient
    Inherits MarshalByRefObject

    ''' <summary>Stores three UPCs once, then returns the codes of the page (code descending) and the total count.</summary>
    Public Function Search(DescriptionPart As String, StartRow As Integer, Take As Integer) As String
        If Not UPC.UPCPLUExist("s7-A") Then
            For Each code In {"s7-B", "s7-A", "s7-C"}
                Dim upc As New UPC With {.Code = code, .Description = "Whole zzs7 milk " & code}
                upc.AddOrUpdateUpc()
            Next
        End If
        Dim filter As New UpcSearchFilter With {.Description = DescriptionPart, .StartRow = StartRow, .TakeRecordCount = Take,
            .SortFields = New List(Of SortDescription) From {New SortDescription("Code", System.ComponentModel.ListSortDirection.Descending)}}
        Return String.Join(" ", UPC.FindUpcs(filter).Select(Function(u) u.Code)) & "|" & UPC.FindUpcCount(filter)
    End Function

End Class
