''' <summary>Terminate Vendor, Violation Definitions and a high-risk record without expiry, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class VendorTerminationViolationsAndHighRiskTests

    Private ReadOnly m_Client As VendorTerminationViolationsAndHighRiskClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorTerminationViolationsAndHighRiskClient)()
    End Sub

    ''' <summary>
    ''' Vendor C terminated today: Terminated (status 2, one VendorNavigationManager gives the no-longer-authorized menu)
    ''' in its folder and in search; vendor D terminated from tomorrow stays Authorized.
    ''' </summary>
    <Fact>
    Public Sub TerminatingAVendorTodayTerminatesItsAuthorization()
        Dim c = m_Client.AuthorizedVendor("Vendor C ")
        m_Client.Terminate(c, Date.Today)
        Assert.Equal("2 Terminated|Terminated", m_Client.FolderAndSearchStatus(c))

        Dim d = m_Client.AuthorizedVendor("Vendor D ")
        m_Client.Terminate(d, Date.Today.AddDays(1))
        Assert.Equal("1 Authorized|Authorized", m_Client.FolderAndSearchStatus(d))
    End Sub

    <Fact>
    Public Sub ViolationDefinitionsListsEachViolationWithItsTypeAndID()
        Dim overcharging = m_Client.DefineViolation("Overcharging", 1)
        Dim substitution = m_Client.DefineViolation("Unauthorized substitution", 2)
        Assert.Equal({"F" & overcharging.ToString("000") & " Federal Overcharging", "S" & substitution.ToString("000") & " State Unauthorized substitution"},
                     m_Client.ListedViolations(overcharging, substitution))
    End Sub

    <Fact>
    Public Sub AHighRiskRecordWithoutExpiryReopensAndSavesANewComment()
        Assert.Equal("no expiry|Seen again|True", m_Client.IndicateThenEditWithoutExpiry(m_Client.AuthorizedVendor("High Risk Market ")))
    End Sub

End Class

''' <summary>The calls of VendorTerminationViolationsAndHighRiskTests, made in the client's domain.</summary>
Public Class VendorTerminationViolationsAndHighRiskClient
    Inherits MarshalByRefObject

    ''' <summary>A new vendor of the seeded local agency saved as the vendor screen saves it, then approved as VendorCheckItemFinishPopup approves it; returns its ID.</summary>
    Public Function AuthorizedVendor(Name As String) As Integer
        Dim vendor As New Vendor With {.Name = Name & Guid.NewGuid().ToString(), .LocalAgencyID = 1}
        vendor.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                    New List(Of VendorOperationToState), False, False, New List(Of AssessmentAnswer))
        Dim auth = VendorAuthorization.GetVendorAuthorization(vendor.CurrentVendorAuthorization.ID)
        auth.VendorAuthorizationStatus = Configuration.Current.VendorAuthorizationStatuses.Single(Function(_Item) _Item.ID = 1)
        auth.EffectiveDate = TormevoDate.Today
        auth.ExpirationDate = DateAdd(DateInterval.Year, 3, TormevoDate.Today)
        VendorAuthorization.UpdateVendorAuthorization(auth)
        Return vendor.ID
    End Function

    ''' <summary>Saves a termination from that date with the first active reason, as VendorTerminate.ConfirmTerminate saves it.</summary>
    Public Sub Terminate(VendorID As Integer, EffectiveDate As Date)
        VendorTermination.AddOrUpdateVendorTermination(New VendorTermination With {.VendorID = VendorID, .EffectiveTerminationDate = EffectiveDate, .Comment = "Contract ended",
            .lkVendorTerminationReasonID = Configuration.Current.VendorTerminationReasons.First(Function(_R) _R.IsActive).ID}, False)
    End Sub

    ''' <summary>"status ID and name of the vendor as its folder reads it|status the vendor search shows".</summary>
    Public Function FolderAndSearchStatus(VendorID As Integer) As String
        Dim v = Vendor.GetVendor(VendorID)
        Return v.CurrentVendorAuthorization.VendorAuthorizationStatusID & " " & v.CurrentVendorAuthorization.VendorAuthorizationStatus.Name & "|" &
               Vendor.SearchVendors(New VendorSearchFilter With {.VendorName = v.Name, .StartRow = 1}).Single().StatusDisplay
    End Function

    ''' <summary>Defines an active violation of that type as ViolationDefinition saves it; returns its ID.</summary>
    Public Function DefineViolation(ShortDescription As String, TypeID As Integer) As Integer
        Return New Violation With {.ctViolationTypeID = TypeID, .Category = "Compliance", .ShortDescription = ShortDescription,
                                   .Description = ShortDescription, .ReviewPeriod = 12, .IsActive = True}.Save()
    End Function

    ''' <summary>"ID type short description" of those violations, as ViolationDefinitions lists them.</summary>
    Public Function ListedViolations(ParamArray IDs As Integer()) As String()
        Return Violation.GetViolations().Where(Function(_V) IDs.Contains(_V.ID)).Select(Function(_V) _V.IdDisplay & " " & _V.ViolationTypeName & " " & _V.ShortDescription).ToArray()
    End Function

    ''' <summary>
    ''' Marks the vendor high risk with no expiry as HighRiskIndication.SaveHighRisk does, reopens it as CheckForCurrentHighRiskStatus
    ''' does and saves a new comment; "the expiry reopened|the comment reopened after the second save|whether the vendor is high risk".
    ''' </summary>
    Public Function IndicateThenEditWithoutExpiry(VendorID As Integer) As String
        VendorHighRisk.InsertOrUpdateHighRisk(New VendorHighRisk With {.VendorID = VendorID, .EffectiveDate = TormevoDateTime.Now, .ExpirationDate = Nothing, .AssignmentComment = "Seen"})
        Dim reopened = VendorHighRisk.GetCurrentHighRisksByVendor(VendorID)(0)
        Dim expiry = If(reopened.ExpirationDate.HasValue, reopened.ExpirationDate.Value.ToString("yyyy-MM-dd"), "no expiry")
        reopened.ExpirationDate = Nothing
        reopened.AssignmentComment = "Seen again"
        VendorHighRisk.InsertOrUpdateHighRisk(reopened)
        Return expiry & "|" & VendorHighRisk.GetCurrentHighRisksByVendor(VendorID).Single().AssignmentComment & "|" & Vendor.GetVendor(VendorID).IsHighRisk
    End Function

End Class
