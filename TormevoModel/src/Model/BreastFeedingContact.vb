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
        Public Property DataCollectionDate As Date?
        Public Property EverBreastfed As String
        Public Property FormulaAmountDisplay As Object
        Public Property FormulaAmountInOunces As String
        Public Property Frequency As Object
        Public Property IsBreastfeeding As Boolean
        Public Property IsBreastfeedingMultiples As Boolean
        Public Property IsGivingFormula As Boolean
        Public Property LastModifiedByAppUser As AppUser
        Public Property NumberofStools As String
        Public Property NumberofWetDiapers As String
        Public Property StoppedReason As Object
        Public Property SupplementGivenAge As Lookup.SupplementGivenAge

    End Class

End Namespace
