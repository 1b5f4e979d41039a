Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Authorization record, as the view models read it.
    ''' </summary>
    Public Class VendorAuthorization
        Inherits ModelBase

        Public Property VendorAuthorizationSteps As List(Of VendorAuthorizationStep)
        Public Property VendorAuthorizationStatus As Lookup.VendorAuthorizationStatus
        Public Property EffectiveDate As Date
        Public Property ExpirationDate As Date
        Public Property VendorMonitoringVisitID As Integer
        Public Property IsCorporate As Boolean
        Public Property AssessmentAnswers As List(Of AssessmentAnswer)
        ''' <summary>Whether the authorization needs a slot override (Nothing until checked).</summary>
        Public Property SlotOverrideRequired As Boolean?
        Public Property SlotOverrideAuthorized As Boolean?
        Public Property VendorAuthorizationStatusID As Integer

        ''' <summary>The checklist steps the system itself completes (SystemDefinedVendorAuthorizationStepID).</summary>
        Public Enum SystemVendorAuthorizationSteps
            VendorInitialApprovalSubmitApplication = 1
            Banking = 2
            SignUpForTraining = 3
            MonitoringVisit = 4
            IssueStamp = 5
            fiftypercentanalysis = 6
        End Enum

        Public Shared Function GetVendorAuthorization(ID As Integer) As VendorAuthorization
            Return DataServicesFactory.GetVendorDataservice().GetVendorAuthorization(ID)
        End Function

        Public Shared Sub UpdateVendorAuthorization(Authorization As VendorAuthorization)
            DataServicesFactory.GetVendorDataservice().SaveVendorAuthorization(Authorization)
        End Sub

        Public Shared Function GetVendorAuthorizationSteps(VendorAuthorizationID As Integer) As List(Of VendorAuthorizationStep)
            Return If(GetVendorAuthorization(VendorAuthorizationID)?.VendorAuthorizationSteps, New List(Of VendorAuthorizationStep))
        End Function

        Public Shared Function GetVendorAuthorizationStep(VendorAuthorizationStepID As Integer) As VendorAuthorizationStep
            Return DataServicesFactory.GetVendorDataservice().GetVendorAuthorizationStep(VendorAuthorizationStepID)
        End Function

        ''' <summary>The assessment questions asked of a vendor applying for authorization.</summary>
        Public Shared Function GetVendorAssessmentQuestions() As List(Of AssessmentQuestion)
            Return DataServicesFactory.GetVendorDataservice().GetVendorAssessmentQuestions()
        End Function

        ''' <summary>
        ''' Marks that system step of the authorization finished. An authorization not saved yet (a new vendor's) carries
        ''' the step, finished, to its save, whose new checklist then has it finished.
        ''' </summary>
        Public Shared Function UpdateVendorAuthorizationStep(Authorization As VendorAuthorization, SystemStep As SystemVendorAuthorizationSteps, Comment As String) As Tuple(Of Boolean, VendorAuthorizationStep)
            If Authorization.ID = 0 Then
                Dim finished As New VendorAuthorizationStep With {.SystemDefinedVendorAuthorizationStepID = SystemStep, .IsFinished = True, .CompletedDatetime = Date.Now, .Comment = Comment}
                Authorization.VendorAuthorizationSteps = If(Authorization.VendorAuthorizationSteps, New List(Of VendorAuthorizationStep))
                Authorization.VendorAuthorizationSteps.Add(finished)
                Return Tuple.Create(True, finished)
            End If
            Return UpdateVendorAuthorizationStep(Authorization.ID, SystemStep, Comment)
        End Function

        ''' <summary>
        ''' Marks that system step of the authorization finished. Item1 is True when a step was
        ''' finished now (the navigation checklist then needs reloading); Item2 is that step.
        ''' </summary>
        Public Shared Function UpdateVendorAuthorizationStep(VendorAuthorizationID As Integer, SystemStep As SystemVendorAuthorizationSteps, Comment As String) As Tuple(Of Boolean, VendorAuthorizationStep)
            Dim finished = DataServicesFactory.GetVendorDataservice().FinishSystemVendorAuthorizationStep(VendorAuthorizationID, SystemStep, Comment)
            Return Tuple.Create(finished IsNot Nothing, finished)
        End Function
    End Class
End Namespace
