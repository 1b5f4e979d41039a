Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrument
        Inherits ModelBase

        Public Property Clinic As Clinic
        Public Property ClinicID As Integer
        Public Property CommentThreadID As Integer
        Public Property ExpirationDate As Date
        Public Property FICreationStatus As Lookup.FICreationStatus
        Public Property FamilyID As Integer
        Public Property FirstName As String
        Public Property FirstUseDate As Date
        Public Property FoodInstrumentDetails As List(Of FoodInstrumentDetail)
        Public Property FoodInstrumentTypeID As Integer
        Public Property IsExcludedFromNTE As Boolean
        Public Property IsSenttoBank As Boolean
        Public Property LastName As String
        Public Property LastUseDate As Date?
        Public Property ManualTemplate As ManualTemplate
        Public Property ManualTemplateID As Integer
        Public Property MockParticipantID As Integer
        Public Property ObligationAmount As Decimal
        Public Property PaidAmount As Decimal
        Public Property PaidDate As Date
        Public Property ParticipationMonthID As Integer
        Public Property PeerGroupID As Integer?
        Public Property PresentmentAmount As Decimal
        Public Property ReplaceFoodInstrumentDetails As List(Of FoodInstrumentDetail)
        Public Property SerialNumber As Integer
        Public Property SignatureID As Integer
        Public Property VendorID As Integer?
        Public Property ctFICreationStatusID As Integer
        Public Property ctFIParticipationTypeID As Integer

    End Class

End Namespace
