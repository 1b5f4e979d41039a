Namespace Tormevo.Model
    ''' <summary>
    ''' Journal Transaction History record, as the view models read it.
    ''' </summary>
    Public Class JournalTransactionHistory
        ''' <summary>
        ''' This class does not inherit ModelBase, unlike the other records, so it has no ID
        ''' property of its own and ActivityId is the only key it carries.
        ''' </summary>
        Public Property ActivityDescription As String
        Public Property ActivityId As Integer
        Public Property IndividualName As String
        Public Property WICStaffNameModified As String
        Public Property OccurrenceDate As Date
        Public Property CardHolder As String
        Public Property DeactivateReason As String
        Public Property CardNumber As Integer
        ''' <summary>
        ''' This holds one of the JournalActivityTypes values, such as 305 for purchases;
        ''' ActivityType below is a separate text field, and nothing here derives it from this ID.
        ''' </summary>
        Public Property ActivityTypeID As Integer
        Public Property FamilyWICId As String
        Public Property AdditionalInfo As String
        Public Property WICStaffCreatedID As String
        Public Property WICStaffNameCreated As String
        ''' <summary>
        ''' No list is allocated here, so the property is Nothing until it is assigned.
        ''' </summary>
        Public Property EBTRedemptionTransactiondetail As List(Of EBTRedemptionTransactionDetail)
        Public Property VendorName As String
        Public Property VendorWicId As String
        Public Property LaneNumber As Integer
        Public Property ActivityType As String

        ' The details behind a journal entry: its ActivityId is the ID of the record the activity wrote.

        Public Function GetFoodPrescriptionDetailsForPrescription(ActivityId As Integer) As List(Of FoodPrescriptionDetail)
            ' Each lookup takes ActivityId as a parameter, which shadows the property of the same
            ' name, so the entry's own ActivityId is never read. The caller must pass it, e.g.
            ' entry.GetGoalsInformation(entry.ActivityId).
            Return DataServicesFactory.GetFamilyDataservice().GetFoodPrescriptionDetails(ActivityId)
        End Function

        Public Function GetGoalsInformation(ActivityId As Integer) As CarePlanGoalAssigned
            Return DataServicesFactory.GetFamilyDataservice().GetCarePlanGoalAssigned(ActivityId)
        End Function

        Public Function GetIDEBTCardIssuanceInformation(ActivityId As Integer) As CardIssuance
            Return DataServicesFactory.GetFamilyDataservice().GetCardIssuance(ActivityId)
        End Function

        Public Function GetBreastPumpInformation(ActivityId As Integer) As BreastPumpIssuanceContact
            Return DataServicesFactory.GetFamilyDataservice().GetBreastPumpIssuanceContact(ActivityId)
        End Function

        Public Function GetCertificationInformation(ActivityId As Integer) As Certification
            ' This is the only lookup here that goes to the certification data service rather than
            ' the family one.
            Return DataServicesFactory.GetCertificationDataService().GetCertification(ActivityId)
        End Function

        Public Function GetNutritionEducationInformation(ActivityId As Integer) As NutritionEducationContactDetail
            Return DataServicesFactory.GetFamilyDataservice().GetNutritionEducationContactDetail(ActivityId)
        End Function

        ''' <summary>
        ''' This lookup is Shared, unlike the others, so it can be called on the class without a
        ''' journal entry; its parameter is the only ID it uses.
        ''' </summary>
        Public Shared Function GetReferralInformation(ActivityId As Integer) As ReferralContactDetail
            Return DataServicesFactory.GetFamilyDataservice().GetReferralContactDetail(ActivityId)
        End Function

        Public Function GetPeerInformation(ActivityId As Integer) As BreastFeedingPeerCounseling
            Return DataServicesFactory.GetFamilyDataservice().GetBreastFeedingPeerCounseling(ActivityId)
        End Function
    End Class
End Namespace
