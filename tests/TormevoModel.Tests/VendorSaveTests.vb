''' <summary>
''' Checks that the vendor screen's save and the corporate parent's save store every part they are
''' given and read it back whole. The tests call VendorSaveClient, which the fixture creates in the
''' client's domain. The client saves through the model and flattens what it reads back into one
''' string, so each assertion compares one expected text field by field.
''' </summary>
<Collection("DataServices")>
Public Class VendorSaveTests

    Private ReadOnly m_Client As VendorSaveClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorSaveClient)()
    End Sub

    <Fact>
    Public Sub VendorSavedTwiceComesBackWholeWithOneOperation()
        ' Fields in order: status, owner name and share, owner link, state of the current
        ' operation, slot override required/authorized, assessment answer, whether the operation
        ' was reused, and hours count. The 3 and True/False are the first, eighth and ninth
        ' arguments Save got.
        Assert.Equal("3|Pat:60|Pat:True:60|17|True/False|2|1 operation|1 hours", m_Client.SaveTwiceAndReload())
    End Sub

    <Fact>
    Public Sub NewCorporateParentSavedWithItsContactAndOwner()
        Assert.Equal("Lee|Kim:100", m_Client.SaveNewParentAndReload())
    End Sub

End Class

''' <summary>The vendor save of the vendor screen, made in the client's domain.</summary>
Public Class VendorSaveClient
    Inherits MarshalByRefObject

    ''' <summary>Saves a vendor with every part as the vendor screen passes them, saves it again, and describes it as read back.</summary>
    Public Function SaveTwiceAndReload() As String
        Dim vendor As New Vendor With {.Name = "Corner Market " & Guid.NewGuid().ToString()}
        Dim operation As New VendorOperation With {.SquareFootage = "1200"}
        Dim owner As New VendorOwner With {.Person = New Person With {.FirstName = "Pat"}, .PercentOwned = 60, .IsActive = True}
        Dim links As New List(Of VendorToVendorOwner) From {New VendorToVendorOwner With {.VendorOwner = owner, .IsActive = True, .PercentOwned = 60}}
        Dim states As New List(Of VendorOperationToState) From {New VendorOperationToState With {.StateID = 17}}
        Dim answers As New List(Of AssessmentAnswer) From {New AssessmentAnswer With {.AssessmentQuestionID = 4, .AssessmentQuestionAnswerID = 2}}
        ' Both passes reuse the same operation, owner, links, states and answers objects, and only
        ' the hours list is new each pass. The assertions then require one operation and one hours
        ' row after two saves, not two.
        For save = 1 To 2
            Dim hours As New List(Of HoursOfOperation) From {New HoursOfOperation With {.DayOfWeek = 1, .StartTime = 8, .EndTime = 17}}
            vendor.Save(3, New Address, operation, hours, New List(Of VendorOwner) From {owner}, links, states, True, False, answers)
        Next

        Dim back = Vendor.GetVendor(vendor.ID)
        ' The current operation's ID filters the states and selects the hours, so rows stored
        ' under some other operation are not counted.
        Dim operations = back.CurrentVendorOperation.ID
        ' "1 operation" needs the operation instance passed in to carry the current operation's ID
        ' afterwards, and that ID must not be 0.
        Return String.Join("|", back.VendorStatus,
                           back.VendorOwners.Single().Person.FirstName & ":" & back.VendorOwners.Single().PercentOwned,
                           back.VendorToVendorOwners.Select(Function(l) l.VendorOwner.Person.FirstName & ":" & l.IsActive & ":" & l.PercentOwned).Single(),
                           back.VendorOperationToStates.Where(Function(s) s.VendorOperationID = operations).Single().StateID,
                           back.CurrentVendorAuthorization.SlotOverrideRequired & "/" & back.CurrentVendorAuthorization.SlotOverrideAuthorized,
                           back.CurrentVendorAuthorization.AssessmentAnswers.Single().AssessmentQuestionAnswerID,
                           If(operation.ID = operations AndAlso operations <> 0, "1 operation", "new operation " & operations),
                           back.GetHoursOfOperation(operations).Count & " hours")
    End Function

    ''' <summary>Saves a new corporate parent as the parent screen does, adding to the new model's lists, and describes it as read back.</summary>
    Public Function SaveNewParentAndReload() As String
        Dim parent As New VendorParent With {.Name = "Corner Holdings " & Guid.NewGuid().ToString(), .IsApproved = True}
        parent.VendorContactPersons.Add(New VendorContactPerson With {.FirstName = "Lee"})
        parent.VendorParentOwners.Add(New VendorParentOwner With {.Person = New Person With {.FirstName = "Kim"}, .PercentOwned = 100})
        ' Save returns the saved parent, and its ID is used to read the parent back fresh. The
        ' contact and owner were only added to the lists, so finding them proves Save stored the
        ' child rows.
        Dim back = VendorParent.GetVendorParent(parent.Save().ID)
        Return back.VendorContactPersons.Single().FirstName & "|" & back.VendorParentOwners.Single().Person.FirstName & ":" & back.VendorParentOwners.Single().PercentOwned
    End Function

End Class
