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
        Public Property FoodInstrumentDetails As New List(Of FoodInstrumentDetail)
        Public Property FoodInstrumentTypeID As Integer
        Public Property IsExcludedFromNTE As Boolean
        Public Property IsSenttoBank As Boolean
        Public Property LastName As String
        Public Property LastUseDate As Date?
        Public Property ManualTemplate As ManualTemplate
        Public Property ManualTemplateID As Integer?
        Public Property MockParticipantID As Integer
        Public Property ObligationAmount As Decimal
        Public Property PaidAmount As Decimal?
        Public Property PaidDate As Date?
        Public Property ParticipationMonthID As Integer
        Public Property PeerGroupID As Integer?
        Public Property PresentmentAmount As Decimal?
        Public Property SerialNumber As Decimal
        Public Property SignatureID As Integer?
        Public Property VendorID As Integer?
        Public Property ctFICreationStatusID As Integer
        Public Property ctFIParticipationTypeID As Integer

        Public Shared Function GetOverrideHistory(ID As Integer) As List(Of FoodInstrumentOverrideWithVendor)
            Return DataServicesFactory.GetFoodDataService().GetOverrideHistory(ID)
        End Function

        Public Property IsExpired As Boolean

        Public Shared Function UpdatePrintDates(FoodInstrumentsList As List(Of FoodInstrument)) As Boolean
            Return DataServicesFactory.GetFoodDataService().UpdatePrintDates(FoodInstrumentsList)
        End Function

        Public Shared Function GetFoodInstrumentBySerialNumber(SerialNumber As Long) As FoodInstrument
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentBySerialNumber(SerialNumber)
        End Function

        Public Shared Function GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart As Date, DateCounterEnd As Date, ClinicIDList As List(Of Integer)) As List(Of FoodInstrument)
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentIssuanceByDateRangeAndClinicIDList(DateCounterStart, DateCounterEnd, ClinicIDList)
        End Function

        Public Shared Function GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID As Integer) As Integer
            Return DataServicesFactory.GetFoodDataService().GetIssuedOrPreviouslyIssuedFoodInstrumentCount(ID)
        End Function

        Public Shared Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As String, ToList As List(Of FoodInstrument), CashValue As Integer) As FoodIssuanceReturnObject
            Return DataServicesFactory.GetFoodDataService().IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID, ID, FamilyIdentifier, ToList, CashValue)
        End Function

        Public Shared Function CreateFINumberString(FoodInstruments As List(Of FoodInstrument)) As String
            Return DataServicesFactory.GetFoodDataService().CreateFINumberString(FoodInstruments)
        End Function

        ''' <summary>
        ''' Issues the new food instruments (with their details) on that server, numbered from the
        ''' starting serial number (0: the next free numbers); returns them as saved, with IDs and serial numbers.
        ''' </summary>
        Public Shared Function IssueFoodInstruments(ServerID As Integer, NewFoodInstruments As List(Of FoodInstrument), StartingSerialNumber As Decimal, Offline As Boolean) As List(Of FoodInstrument)
            Return DataServicesFactory.GetFoodDataService().IssueFoodInstruments(ServerID, NewFoodInstruments, StartingSerialNumber, Offline)
        End Function

        ''' <summary>Issues the new food instruments on the central server (server 1).</summary>
        Public Shared Function IssueFoodInstruments(NewFoodInstruments As List(Of FoodInstrument), StartingSerialNumber As Decimal, Offline As Boolean) As List(Of FoodInstrument)
            Return IssueFoodInstruments(1, NewFoodInstruments, StartingSerialNumber, Offline)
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
            If SerialNumber.HasValue Then Me.SerialNumber = SerialNumber.Value
            ID = DataServicesFactory.GetFoodDataService().SaveFoodInstrument(ServerID, Me)
        End Sub

        ''' <summary>True when the instrument was made on the online (state) server, not on an offline one.</summary>
        Public Property IsOnline As Boolean

        ''' <summary>True when sending the benefits of the instrument to the EBT host failed.</summary>
        Public Property EBTIssuanceFailed As Boolean


        ''' <summary>Issues the new instruments on the online (state) server, as IssueFoodInstruments does for an offline one.</summary>
        Public Shared Function IssueFoodInstruments(NewFoodInstruments As List(Of FoodInstrument), StartingSerialNumber As Integer, Optional Online As Boolean = Nothing) As List(Of FoodInstrument)
            Return IssueFoodInstruments(0, NewFoodInstruments, StartingSerialNumber, Online)
        End Function

        ''' <summary>
        ''' Puts NewDetails on the food instrument in place of OriginalDetails (the details read with
        ''' it); the result reports a concurrent operation when the stored details changed meanwhile.
        ''' </summary>
        Public Shared Function ReplaceFoodInstrumentDetails(FoodInstrumentID As Integer, OriginalDetails As List(Of FoodInstrumentDetail), NewDetails As List(Of FoodInstrumentDetail)) As FoodIssuanceReturnObject
            Return DataServicesFactory.GetFoodDataService().ReplaceFoodInstrumentDetails(FoodInstrumentID, OriginalDetails, NewDetails)
        End Function

    End Class

End Namespace
