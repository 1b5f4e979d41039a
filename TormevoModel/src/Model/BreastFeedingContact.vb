Namespace Tormevo.Model

    ''' <summary>
    ''' Breast feeding contact record, as the view models read it.
    ''' </summary>
    Public Class BreastFeedingContact
        Inherits ModelBase

        Public Property BreastFeedingContactComplications As List(Of BreastFeedingContactComplication)
        Public Property BreastFeedingStoppedAge As Lookup.BreastFeedingStoppedAge
        Public Property BreastFeedingStoppedAgeID As Integer
        Public Property BreastFeedingStoppedReasonID As Integer
        Public Property ChildID As Integer?
        Public Property ContactDate As Date
        Public Property CreatedByAppUser As AppUser
        Public Property DataCollectionDate As Date?
        Public Property EverBreastfed As String
        Public Property FormulaAmountDisplay As Object
        Public Property FormulaAmountInOunces As String
        Public Property Frequency As Object
        Public Property IndividualID As Integer
        Public Property IsBreastfeeding As Boolean
        Public Property IsBreastfeedingMultiples As Boolean
        Public Property IsGivingFormula As Boolean
        Public Property LastModifiedByAppUser As AppUser
        Public Property NumberofStools As String
        Public Property NumberofWetDiapers As String
        Public Property StoppedReason As Object
        Public Property SupplementGivenAge As Lookup.SupplementGivenAge


        ''' <summary>The breastfeeding contacts of the woman (IsWoman), or those about the child, newest first.</summary>
        Public Shared Function LoadByIndividual(IndividualID As Integer, IsWoman As Boolean) As List(Of BreastFeedingContact)
            Return DataServicesFactory.GetCertificationDataService().GetBreastFeedingContacts(IndividualID, IsWoman).OrderByDescending(Function(c) c.ContactDate).ToList()
        End Function

        ''' <summary>The latest breastfeeding contact of the woman (IsWoman) or about the child; Nothing when there is none.</summary>
        Public Shared Function LoadLatestContactByIndividual(IndividualID As Integer, IsWoman As Boolean) As BreastFeedingContact
            Return LoadByIndividual(IndividualID, IsWoman).FirstOrDefault()
        End Function

    End Class

End Namespace
