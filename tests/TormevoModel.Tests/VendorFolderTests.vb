<Collection("DataServices")>
Public Class VendorFolderTests

    Private ReadOnly m_Client As VendorFolderClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorFolderClient)()
    End Sub

    <Fact>
    Public Sub SavedVendorReadsBackWithItsAuthorizationStatus()
        Assert.Equal("3 Approval In Progress", m_Client.AuthorizationStatusReadBack())
    End Sub

    <Fact>
    Public Sub NewAuthorizationHasItsChecklistSteps()
        Assert.Equal("15 steps, 0 finished, Authorization Packet True", m_Client.NewChecklist())
    End Sub

    <Fact>
    Public Sub CompletedPacketStepIsFinished()
        Assert.True(m_Client.SendPacket())
    End Sub

    <Fact>
    Public Sub FiftyPercentAnswerReadsBack()
        Assert.Equal("True True True", m_Client.FiftyPercentAnalysis())
    End Sub

    <Fact>
    Public Sub ApplicationIdFilterFindsOneVendor()
        Assert.True(m_Client.SearchByApplicationID())
    End Sub

End Class

''' <summary>The model calls of the vendor folder and its checklist pages, made in the client's domain.</summary>
Public Class VendorFolderClient
    Inherits MarshalByRefObject

    ''' <summary>A new vendor with a new authorization, saved as the vendor screen saves it.</summary>
    Private Shared Function SaveNewVendor() As Vendor
        Dim vendor As New Vendor With {.Name = "Folder Market " & Guid.NewGuid().ToString()}
        vendor.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                    New List(Of VendorOperationToState), False, False, New List(Of AssessmentAnswer))
        Return vendor
    End Function

    ''' <summary>The status the folder's navigation reads (VendorNavigationManager.vb:271), as read back.</summary>
    Public Function AuthorizationStatusReadBack() As String
        Dim status = Vendor.GetVendor(SaveNewVendor().ID).CurrentVendorAuthorization.VendorAuthorizationStatus
        Return status.ID & " " & status.Name
    End Function

    ''' <summary>The checklist of the new authorization, as the folder's navigation reads it.</summary>
    Public Function NewChecklist() As String
        Dim steps = VendorAuthorization.GetVendorAuthorizationSteps(SaveNewVendor().CurrentVendorAuthorization.ID)
        Return steps.Count & " steps, " & steps.Where(Function(_S) _S.IsFinished).Count() & " finished, Authorization Packet " &
            steps.Any(Function(_S) _S.SystemDefinedVendorAuthorizationStep.Name = "Authorization Packet")
    End Function

    ''' <summary>The packet step completed as SendAuthorizationPacket.OnOK completes it; whether the checklist shows it finished.</summary>
    Public Function SendPacket() As Boolean
        Dim authorizationID = SaveNewVendor().CurrentVendorAuthorization.ID
        Dim packet = VendorAuthorization.GetVendorAuthorizationSteps(authorizationID).Single(Function(_S) _S.SystemDefinedVendorAuthorizationStep.Name = "Authorization Packet")
        Dim updatedStep = VendorAuthorization.GetVendorAuthorizationStep(packet.VendorAuthorizationStepID)
        updatedStep.CompletedByAppUserID = 1
        updatedStep.CompletedDatetime = Date.Now
        updatedStep.Comment = "Sent"
        VendorAuthorizationStep.UpdateVendorAuthorizationStep(updatedStep)
        Return VendorAuthorization.GetVendorAuthorizationSteps(authorizationID).Single(Function(_S) _S.VendorAuthorizationStepID = packet.VendorAuthorizationStepID).IsFinished
    End Function

    ''' <summary>
    ''' The answer saved as FiftyPercentAnalysis.OnOK saves it, on the vendor the folder holds: "answer read back, step
    ''' finished now, checklist step finished".
    ''' </summary>
    Public Function FiftyPercentAnalysis() As String
        Dim current = Vendor.GetVendor(SaveNewVendor().ID)
        current.CurrentVendorOperation.Percent50VendorAnalysis = True
        current.CurrentVendorOperation.Save()
        Dim finished = VendorAuthorization.UpdateVendorAuthorizationStep(current.CurrentVendorAuthorization, VendorAuthorization.SystemVendorAuthorizationSteps.fiftypercentanalysis, Nothing).Item1
        Dim back = Vendor.GetVendor(current.ID)
        Return back.CurrentVendorOperation.Percent50VendorAnalysis & " " & finished & " " &
            back.CurrentVendorAuthorization.VendorAuthorizationSteps.Single(Function(_S) _S.SystemDefinedVendorAuthorizationStep.Name = "50% Vendor Analysis").IsFinished
    End Function

    ''' <summary>Two new vendors; whether the search's Application ID filter finds the first alone.</summary>
    Public Function SearchByApplicationID() As Boolean
        Dim first = SaveNewVendor()
        SaveNewVendor()
        Dim found = Vendor.SearchVendors(New VendorSearchFilter With {.VendorAppID = first.ApplicationId.ToString(), .StartRow = 1})
        Return found.Count = 1 AndAlso found.Single().ID = first.ID
    End Function

End Class
