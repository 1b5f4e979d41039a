Namespace Tormevo.Model

    ''' <summary>
    ''' Application record, as the view models read it.
    ''' </summary>
    Public Class Application
        Inherits ModelBase

        Public Property AnthropometricContact As AnthropometricContact
        Public Property AnthropometricContactID As Integer
        Public Property ApplicationDate As Date
        Public Property ApplicationStatus As Lookup.ApplicationStatus
        Public Property ApplicationStatusID As Integer
        Public Property BloodworkContact As String
        Public Property BloodworkContactID As Integer
        Public Property DietaryContact As DietaryContact
        Public Property DietaryContactID As Integer
        Public Property IdentificationProof As Lookup.IdentityDocument
        Public Property IdentityDocumentID As Integer?
        Public Property ImmunizationContact As ImmunizationContact
        Public Property ImmunizationContactID As Integer?
        Public Property InEligibilityDeterminationDate As Date?
        Public Property InEligibilityDeterminedByAppUserID As Integer
        Public Property InEligibilityReason As Lookup.ApplicationInEligibilityReason
        Public Property Individual As Individual
        Public Property IndividualID As Integer
        Public Property IsAnthroContactWithinValidPeriod As Boolean
        Public Property IsBloodworkContactWithinValidPeriod As Boolean
        Public Property IsLeadTestContactWithinValidPeriod As Boolean
        Public Property LeadTestContact As String
        Public Property LeadTestContactID As Integer
        Public Property Pregnancy As Pregnancy
        Public Property PregnancyID As Integer?
        Public Property PregnancyOutcome As PregnancyOutcome
        Public Property PregnancyOutcomeID As Integer?
        Public Property ReferralContactID As Integer
        Public Property RiskContact As RiskContact
        Public Property RiskContactID As Integer
        Public Property SocialContact As SocialContact
        Public Property SocialContactID As Integer?
        Public Property WICCategory As Lookup.WICCategory
        Public Property WICCategoryID As Integer


        ''' <summary>Stores the application with the contacts attached to it, taking the IDs the server gave them.</summary>
        Private Sub Save()
            Dim saved As Application = DataServicesFactory.GetCertificationDataService().SaveApplication(Me)
            ID = saved.ID
            DietaryContactID = saved.DietaryContactID
            RiskContactID = saved.RiskContactID
            AnthropometricContactID = saved.AnthropometricContactID
            If DietaryContact IsNot Nothing Then DietaryContact.ID = DietaryContactID
            If RiskContact IsNot Nothing Then RiskContact.ID = RiskContactID
            If AnthropometricContact IsNot Nothing Then AnthropometricContact.ID = AnthropometricContactID
        End Sub

        ''' <summary>Records the ineligibility determined now (reason and user set by the caller).</summary>
        Public Sub UpdateApplicationAsInEligible()
            InEligibilityDeterminationDate = TormevoDateTime.Now
            Save()
        End Sub

        ''' <summary>Stores the application the caller marked expired.</summary>
        Public Sub UpdateApplicationAsExpired()
            Save()
        End Sub

        ''' <summary>Stores the application after the individual's WIC category changed.</summary>
        Public Sub UpdateApplicationWithWICCategoryChangeProcess()
            Save()
        End Sub

        ''' <summary>Stores the identity document chosen for the application.</summary>
        Public Sub UpdateIdentityDocumentforApplication()
            Save()
        End Sub

        Public Sub AddOrUpdateDietaryContact(Contact As DietaryContact)
            DietaryContact = Contact
            Save()
        End Sub

        Public Sub AddOrUpdateImmunizationContact(Contact As ImmunizationContact)
            ImmunizationContact = Contact
            Save()
        End Sub

        ''' <summary>Attaches the risk contact and stores the application; True once stored.</summary>
        Public Function AddOrUpdateRiskContact(Contact As RiskContact) As Boolean
            RiskContact = Contact
            Save()
            Return ID > 0
        End Function

        Public Sub AddOrUpdateAnthropometricContact(Contact As AnthropometricContact)
            AnthropometricContact = Contact
            Save()
        End Sub

        ''' <summary>Records the pregnancy outcome the child was linked to and stores the application.</summary>
        Public Sub AddOrUpdatePregnancyOutcome(Outcome As PregnancyOutcome)
            PregnancyOutcome = Outcome
            PregnancyOutcomeID = If(Outcome Is Nothing, New Integer?, Outcome.ID)
            Save()
        End Sub

        ''' <summary>A child's birth measurements (length, weight): the pregnancy outcome the application holds.</summary>
        Public Function GetChildHealthSummary() As PregnancyOutcome
            Return PregnancyOutcome
        End Function

        ''' <summary>The anthro contact's length, weight and BMI (standard units: inches, pounds); Nothing without an anthro contact.</summary>
        Public Function GetAnthroContactSummary() As AnthroContactSummary
            If AnthropometricContact Is Nothing Then Return Nothing
            Return New AnthroContactSummary With {.Length = AnthropometricContact.Height, .Weight = AnthropometricContact.Weight,
                                                  .BMI = AnthropometricContact.BMI(True)}
        End Function

    End Class

End Namespace
