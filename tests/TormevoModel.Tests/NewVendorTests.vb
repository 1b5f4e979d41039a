''' <summary>
''' Checks the vendor pre-screen save and the checklist approval against the data services. Each
''' check runs its model calls through a NewVendorClient that the shared fixture creates, and
''' reports its outcome as one string that the test compares whole. SavePreScreenVendor builds,
''' marks and saves a new vendor, then reads it back and searches for it by name. Approve and
''' ApproveAndSearch each get a fresh vendor from ApprovedVendor, which saves one and sets its
''' current authorization to status 1.
''' </summary>
<Collection("DataServices")>
Public Class NewVendorTests

    Private ReadOnly m_Client As NewVendorClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of NewVendorClient)()
    End Sub

    <Fact>
    Public Sub PreScreenVendorSavedReadsBackAsNewApplication()
        ' The parts follow SavePreScreenVendor's join order: the marking result, the status ID and
        ' name, the step count, the only finished step's name, and whether the name search matched
        ' just this vendor.
        Assert.Equal("True|3 Approval In Progress|15 steps|Application Received finished alone|found", m_Client.SavePreScreenVendor())
    End Sub

    <Fact>
    Public Sub ApprovalSavedReadsBackAuthorized()
        Assert.Equal("1 Authorized", m_Client.Approve())
    End Sub

    <Fact>
    Public Sub ApprovedVendorIsFoundAuthorized()
        Assert.Equal("Authorized", m_Client.ApproveAndSearch())
    End Sub

End Class

''' <summary>The model calls of the vendor pre-screen's new vendor and of the checklist's approval, made in the client's domain.</summary>
Public Class NewVendorClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A new vendor saved as the vendor screen saves the pre-screen's (Vendor.Commands.vb OnSave, OnThreadedSave): the
    ''' pre-screen's model with a new authorization, its first step marked, then saved; "step marked|status|checklist|
    ''' finished steps|vendor search".
    ''' </summary>
    Public Function SavePreScreenVendor() As String
        ' The GUID in the name keeps the name search below to this run's vendor. The SNAP ID is
        ' the first 7 of the 32 hex digits in the GUID's "N" form.
        Dim vendor As New Vendor With {.Name = "Pre-screen Market " & Guid.NewGuid().ToString(), .VendorSNAPId = Guid.NewGuid().ToString("N").Substring(0, 7)}
        vendor.CurrentVendorAuthorization = New VendorAuthorization
        ' Item1 is the first element of the returned tuple, and the test expects it to be True.
        Dim marked = VendorAuthorization.UpdateVendorAuthorizationStep(vendor.CurrentVendorAuthorization, VendorAuthorization.SystemVendorAuthorizationSteps.VendorInitialApprovalSubmitApplication, Nothing).Item1
        vendor.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                    Nothing, False, False, New List(Of AssessmentAnswer))

        ' Reading back through GetVendor checks what was stored, not the object still held in
        ' memory.
        Dim back = Vendor.GetVendor(vendor.ID).CurrentVendorAuthorization
        Dim finished = back.VendorAuthorizationSteps.Where(Function(_S) _S.IsFinished).Select(Function(_S) _S.SystemDefinedVendorAuthorizationStep.Name).ToList()
        Dim found = Vendor.SearchVendors(New VendorSearchFilter With {.VendorName = vendor.Name, .StartRow = 1})
        ' If anything other than exactly one step is finished, or the search does not give a
        ' single row with this vendor's ID and status display, the part shows a count instead. For
        ' example, two matches give "2 found", so a failure shows what went wrong.
        Return String.Join("|", marked, back.VendorAuthorizationStatus.ID & " " & back.VendorAuthorizationStatus.Name, back.VendorAuthorizationSteps.Count & " steps",
                           If(finished.Count = 1, finished.Single() & " finished alone", finished.Count & " finished"),
                           If(found.Count = 1 AndAlso found.Single().ID = vendor.ID AndAlso found.Single().StatusDisplay = "Approval In Progress", "found", found.Count & " found"))
    End Function

    ''' <summary>The vendor approved as VendorCheckItemFinishPopup.OnFinishOk approves it on step 15, as read back.</summary>
    Public Function Approve() As String
        ' ApprovedVendor creates a new vendor on every call, so Approve and ApproveAndSearch never
        ' share data.
        Dim back = Vendor.GetVendor(ApprovedVendor().ID).CurrentVendorAuthorization
        Return back.VendorAuthorizationStatusID & " " & back.VendorAuthorizationStatus.Name
    End Function

    ''' <summary>The vendor approved as in Approve, as the vendor search lists it next.</summary>
    Public Function ApproveAndSearch() As String
        Dim vendor = ApprovedVendor()
        ' Single throws unless the search returns exactly one row.
        Return Vendor.SearchVendors(New VendorSearchFilter With {.VendorName = vendor.Name, .StartRow = 1}).Single().StatusDisplay
    End Function

    Private Shared Function ApprovedVendor() As Vendor
        Dim vendor As New Vendor With {.Name = "Approved Market " & Guid.NewGuid().ToString()}
        vendor.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                    Nothing, False, False, New List(Of AssessmentAnswer))

        ' This depends on the save having given the vendor a current authorization with an ID.
        Dim auth = VendorAuthorization.GetVendorAuthorization(vendor.CurrentVendorAuthorization.ID)
        ' Status 1 is the one the test expects to read back as "1 Authorized". Single throws if
        ' the configuration holds none or several.
        auth.VendorAuthorizationStatus = Configuration.Current.VendorAuthorizationStatuses.Where(Function(_Item) _Item.ID = 1).Single()
        auth.EffectiveDate = TormevoDate.Today
        auth.ExpirationDate = DateAdd(DateInterval.Year, 3, TormevoDate.Today)
        VendorAuthorization.UpdateVendorAuthorization(auth)
        Return vendor
    End Function

End Class
