Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Anthropometric Contact record, as the view models read it.
    ''' </summary>
    Public Class WomanAnthropometricContact
        Inherits AnthropometricContact

        Public Property MeasurementDate As Date?
        Public Property MeasurementCollectedByAppUserID As Integer?
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date
        Public Property ReferralSource As String
        Public Property CommentThreadID As Integer?
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property lkHeightWeightDeferredReasonID As Integer
        Public Property MeasurementCollectedByAppUser As AppUser
        Public Property LastModifiedByAppUser As AppUser
        Public Property LengthWeightReferralSourceID As Integer?
        Public Property ContactStaffAppUserID As Integer
        Public Property IsMeasurementStandard As Boolean
        Public Property IsLockedAfterCertification As Certification
        Public Property CreatedByAppUser As AppUser
        Public Property HeightWeightDeferredReason As Lookup.HeightWeightDeferredReason
        Public Property CreatedByUser As String
    End Class
End Namespace
