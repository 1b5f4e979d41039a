<Collection("DataServices")>
Public Class VendorAuthorizationIntervalTests

    Private ReadOnly m_Client As VendorAuthorizationIntervalClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of VendorAuthorizationIntervalClient)()
    End Sub

    <Fact>
    Public Sub VendorAuthorizedThroughTheSignStepExpiresAfterTheSeededInterval()
        Assert.Equal("1 Authorized, expires 3 years after today", m_Client.SignAgreement())
    End Sub

    <Fact>
    Public Sub VendorAssessmentQuestionsAreListed()
        Assert.Equal({"Does the store stock the minimum inventory?", "Are WIC-approved foods labelled on the shelves?", "Other observations"},
                     m_Client.VendorAssessmentQuestions())
    End Sub

End Class

''' <summary>The model calls of the checklist's sign step and the vendor assessment questions, made in the client's domain.</summary>
Public Class VendorAuthorizationIntervalClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' A new vendor's Signed Agreement step (system step 15) finished as VendorCheckItemFinishPopup.OnFinishOk finishes
    ''' it: the authorization approved with the expiration the system configuration's interval gives, then the step
    ''' saved; "status, expiration" as read back.
    ''' </summary>
    Public Function SignAgreement() As String
        Dim vendor As New Vendor With {.Name = "Signed Market " & Guid.NewGuid().ToString()}
        vendor.Save(0, New Address, New VendorOperation, New List(Of HoursOfOperation), New List(Of VendorOwner), New List(Of VendorToVendorOwner),
                    Nothing, False, False, New List(Of AssessmentAnswer))
        Dim signStep = VendorAuthorization.GetVendorAuthorizationSteps(vendor.CurrentVendorAuthorization.ID).Single(Function(_S) _S.SystemDefinedVendorAuthorizationStepID = 15)
        Dim finishing = VendorAuthorization.GetVendorAuthorizationStep(signStep.VendorAuthorizationStepID)

        Dim auth = VendorAuthorization.GetVendorAuthorization(finishing.VendorAuthorizationID)
        auth.VendorAuthorizationStatus = Configuration.Current.VendorAuthorizationStatuses.Where(Function(_Item) _Item.ID = 1).Single()
        auth.EffectiveDate = TormevoDate.Today
        auth.ExpirationDate = DateAdd(DateInterval.Year, SystemConfiguration.Current.VendorExpirationYearInterval, TormevoDate.Today)
        VendorAuthorization.UpdateVendorAuthorization(auth)
        finishing.Comment = "Signed"
        finishing.CompletedDatetime = TormevoDate.Today
        finishing.CompletedByAppUserID = 1
        VendorAuthorizationStep.UpdateVendorAuthorizationStep(finishing)

        Dim back = Vendor.GetVendor(vendor.ID).CurrentVendorAuthorization
        Dim years = CInt(DateDiff(DateInterval.Year, back.EffectiveDate, back.ExpirationDate))
        Return back.VendorAuthorizationStatusID & " " & back.VendorAuthorizationStatus.Name & ", expires " & years & " years after " &
            If(back.EffectiveDate = TormevoDate.Today AndAlso back.ExpirationDate = back.EffectiveDate.AddYears(years), "today", back.EffectiveDate.ToShortDateString())
    End Function

    ''' <summary>The questions Manage Assessment Questions lists for the vendor menu's entry (type Vendor), in their order.</summary>
    Public Function VendorAssessmentQuestions() As String()
        Return DietaryContact.GetAllActiveAssessmentQuestions().Where(Function(_Question) _Question.ctAssessmentQuestionTypeID = AssessmentQuestionTypeEnum.Vendor).
            OrderBy(Function(_Question) _Question.SortOrder).Select(Function(_Question) _Question.QuestionText).ToArray()
    End Function

End Class
