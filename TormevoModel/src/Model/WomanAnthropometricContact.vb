Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Anthropometric Contact record, as the view models read it.
    ''' </summary>
    Public Class WomanAnthropometricContact
        Inherits AnthropometricContact

        Public Property MeasurementDate As Date
        Public Property MeasurementCollectedByAppUserID As Integer?
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date
        Public Property ReferralSource As Lookup.LengthWeightReferralSource
        Public Property CommentThreadID As Integer?
        Public Property ScannedDocuments As New List(Of ScannedDocument)
        Public Property lkHeightWeightDeferredReasonID As Integer?
        Public Property MeasurementCollectedByAppUser As AppUser
        Public Property LastModifiedByAppUser As AppUser
        Public Property LengthWeightReferralSourceID As Integer?
        Public Property ContactStaffAppUserID As Integer
        Public Property IsMeasurementStandard As Boolean
        Public Property IsLockedAfterCertification As Boolean
        Public Property CreatedByAppUser As AppUser
        Public Property HeightWeightDeferredReason As Lookup.HeightWeightDeferredReason
        Public Property CreatedByUser As AppUser
        ''' <summary>The woman's age at the measurement, as the growth chart shows it.</summary>
        Public Property AgeAtMeasurementDisplay As String
        Public Property CurrentWeeksGestation As Double
        Public Property GestationPeriod As Double
        ''' <summary>The weight gained since the pre-pregnancy weight; a loss is kept as its size with IsTotalWeightGainNegative set.</summary>
        Public Property TotalWeightGain As Weight
        Public Property IsTotalWeightGainNegative As Boolean
        Public Property ExpectedWeightGain As Weight
        ''' <summary>The woman measured.</summary>
        Public Property IndividualID As Integer

        Public Sub New()
        End Sub

        ''' <summary>A new contact of that woman.</summary>
        Public Sub New(IndividualID As Integer)
            Me.IndividualID = IndividualID
        End Sub

        ''' <summary>Adds a scanned document to the contact (kept when the contact is saved).</summary>
        Public Sub AddScannedDocument(Document As ScannedDocument)
            If ScannedDocuments Is Nothing Then ScannedDocuments = New List(Of ScannedDocument)
            ScannedDocuments.Add(Document)
        End Sub

    End Class
End Namespace
