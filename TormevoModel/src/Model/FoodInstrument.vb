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
        Public Property ReplaceFoodInstrumentDetails As List(Of FoodInstrumentDetail)
        Public Property SerialNumber As Decimal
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

        Public Shared Function IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID As Integer, ID As Integer, FamilyIdentifier As Object, ToList As Object, CashValue As Object) As Boolean
            Return DataServicesFactory.GetFoodDataService().IssueEBTFoodBenefitsByMockParticipantIdentifier(ServerID, ID, FamilyIdentifier, ToList, CashValue)
        End Function

        Public Shared Function CreateFINumberString(FoodInstruments As Object) As String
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

    End Class

End Namespace
