Namespace Tormevo.Model

    ''' <summary>
    ''' Application record, as the view models read it.
    ''' </summary>
    Public Class Application
        Inherits ModelBase

        Public Property AnthropometricContact As String
        Public Property AnthropometricContactID As Integer
        Public Property ApplicationDate As Date
        Public Property ApplicationStatus As Lookup.ApplicationStatus
        Public Property ApplicationStatusID As Integer
        Public Property BloodworkContact As String
        Public Property BloodworkContactID As Integer
        Public Property DietaryContact As DietaryContact
        Public Property DietaryContactID As Integer
        Public Property IdentificationProof As Lookup.IdentityDocument
        Public Property ImmunizationContact As ImmunizationContact
        Public Property ImmunizationContactID As Integer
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
        Public Property ReferralContactID As Integer
        Public Property RiskContact As String
        Public Property RiskContactID As Integer
        Public Property SocialContact As SocialContact
        Public Property SocialContactID As Integer?
        Public Property WICCategory As Lookup.WICCategory
        Public Property WICCategoryID As Integer

    End Class

End Namespace
