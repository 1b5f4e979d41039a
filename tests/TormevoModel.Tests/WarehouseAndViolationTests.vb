''' <summary>Warehouse stock transactions and violation definitions, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class WarehouseAndViolationTests

    Private ReadOnly m_Client As WarehouseAndViolationClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of WarehouseAndViolationClient)()
    End Sub

    <Fact>
    Public Sub IssuingMoreThanIsOnHandFailsAndLeavesTheStock()
        Assert.True(m_Client.ReturnThenIssue(WarehouseID:=901, ProductID:=77, Returned:=3, Issued:=2))
        Assert.False(m_Client.ReturnThenIssue(WarehouseID:=901, ProductID:=77, Returned:=0, Issued:=2))
        Assert.True(m_Client.ReturnThenIssue(WarehouseID:=901, ProductID:=77, Returned:=0, Issued:=1))
    End Sub

    <Fact>
    Public Sub ASoftDeletedViolationLeavesOnlyTheActiveList()
        Dim id = m_Client.SaveViolation()
        m_Client.SoftDelete(id)
        Assert.False(m_Client.IsActiveListed(id))
        Assert.True(m_Client.IsListedAtAll(id))
    End Sub

    <Fact>
    Public Sub ViolationDefinedWithASeededTypeReopensWithIt()
        Assert.Equal("Federal", m_Client.DefineViolation())
    End Sub

End Class

''' <summary>The calls of WarehouseAndViolationTests, made in the client's domain.</summary>
Public Class WarehouseAndViolationClient
    Inherits MarshalByRefObject

    ''' <summary>Returns the cans, then issues; whether there was enough on hand to issue.</summary>
    Public Function ReturnThenIssue(WarehouseID As Integer, ProductID As Integer, Returned As Integer, Issued As Integer) As Boolean
        Dim w As New Warehouse With {.ID = WarehouseID}
        If Returned > 0 Then w.FormulaReturn(ProductID, 0, Returned)
        Try
            Return w.IssueProductFromInventory(ProductID, Issued, 1)
        Catch ex As Tormevo.Framework.Exceptions.InsufficientOnHandInventoryException
            Return False
        End Try
    End Function

    Public Function SaveViolation() As Integer
        Return New Violation With {.ShortDescription = "Overcharge", .IsActive = True}.Save()
    End Function

    ''' <summary>
    ''' Defines a violation as ViolationDefinition saves it, with the first type of the page's list (Configuration's ViolationTypes;
    ''' the page refuses type ID 0); answers the type the page selects when the violation is reopened from the list.
    ''' </summary>
    Public Function DefineViolation() As String
        Dim types = Configuration.Current.ViolationTypes
        Dim id = New Violation With {.ctViolationTypeID = types.First(Function(t) t.ID > 0).ID, .Category = "Compliance", .ShortDescription = "Overcharge",
                                     .Description = "Charged above the shelf price", .ReviewPeriod = 12, .IsActive = True}.Save()
        Return types.First(Function(t) t.ID = Violation.GetViolations().Single(Function(v) v.ID = id).ctViolationTypeID).Name
    End Function

    Public Sub SoftDelete(ID As Integer)
        Violation.SoftDeleteViolation(ID)
    End Sub

    Public Function IsActiveListed(ID As Integer) As Boolean
        Return Violation.GetViolations().Any(Function(v) v.ID = ID)
    End Function

    Public Function IsListedAtAll(ID As Integer) As Boolean
        Return Violation.GetAllViolations().Any(Function(v) v.ID = ID)
    End Function

End Class
