Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrument
        Inherits ModelBase

        Public Property Clinic As Clinic
        Public Property ClinicID As Integer?
        Public Property CommentThreadID As Integer
        Public Property ExpirationDate As Date
        Public Property FICreationStatus As Lookup.FICreationStatus
        Public Property FamilyID As Integer?
        Public Property FirstName As String
        Public Property FirstUseDate As Date?
        Public Property FoodInstrumentDetails As List(Of FoodInstrumentDetail)
        Public Property FoodInstrumentTypeID As Integer
        Public Property IsExcludedFromNTE As Boolean
        Public Property IsSenttoBank As Boolean
        Public Property LastName As String
        Public Property LastUseDate As Date?
        Public Property ManualTemplate As ManualTemplate
        Public Property ManualTemplateID As Integer?
        Public Property MockParticipantID As Integer
        Public Property ObligationAmount As Decimal
        Public Property PaidAmount As Decimal
        Public Property PaidDate As Date
        Public Property ParticipationMonthID As Integer
        Public Property PeerGroupID As Integer?
        Public Property PresentmentAmount As Decimal
        Public Property ReplaceFoodInstrumentDetails As List(Of FoodInstrumentDetail)
        Public Property SerialNumber As Integer
        Public Property SignatureID As Integer?
        Public Property VendorID As Integer?
        Public Property ctFICreationStatusID As Integer
        Public Property ctFIParticipationTypeID As Integer

        Public Shared Function GetOverrideHistory(ID As Integer) As List(Of FoodInstrumentOverrideWithVendor)
            Return DataServicesFactory.GetFoodDataService().GetOverrideHistory(ID)
        End Function

        Public Property IsExpired As Boolean

        Public Shared Function UpdatePrintDates(FoodInstrumentsList As Object) As Boolean
            Return DataServicesFactory.GetFoodDataService().UpdatePrintDates(FoodInstrumentsList)
        End Function

        Public Shared Function GetFoodInstrumentBySerialNumber(SerialNumber As Object) As Object
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentBySerialNumber(SerialNumber)
        End Function

        Public Shared Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Object, DateCounterEnd As Object, ClinicIDList As Object) As Object
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart, DateCounterEnd, ClinicIDList)
        End Function

        Public Shared Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Object
            Return DataServicesFactory.GetFoodDataService().GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID)
        End Function

        Public Shared Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of FoodInstrument), CashValue As Integer) As FoodIssuanceReturnObject
            Return DataServicesFactory.GetFoodDataService().IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID, ID, FamilyIdentifier, ToList, CashValue)
        End Function

        Public Shared Function CreateFINumberString(FoodInstruments As Object) As String
            Return DataServicesFactory.GetFoodDataService().CreateFINumberString(FoodInstruments)
        End Function

        Public Shared Function IssueFoodInstruments(DisconnectedServerID As Integer, NewFoodInstruments As Object, Arg2 As Object, Optional Online As Object = Nothing) As Boolean
            Return DataServicesFactory.GetFoodDataService().IssueFoodInstruments(DisconnectedServerID, NewFoodInstruments, Arg2, Online)
        End Function
        Public Property PrintDate As Date?
        Public Property IssuedDate As Date?
        Public Property PrintName As String
        Public Property IssuedFormat As FoodInstrumentIssuedFormat

        Public Sub SetFICreationStatus(FICreationStatusID As Integer)
            ctFICreationStatusID = FICreationStatusID
        End Sub

        ''' <summary>Saves the food instrument on the server, with the serial number when one is given.</summary>
        Public Sub Save(ServerID As Integer, Optional SerialNumber As Decimal? = Nothing)
            If SerialNumber.HasValue Then Me.SerialNumber = CInt(SerialNumber.Value)
            ID = DataServicesFactory.GetFoodDataService().SaveFoodInstrument(ServerID, Me)
        End Sub

    End Class

End Namespace
