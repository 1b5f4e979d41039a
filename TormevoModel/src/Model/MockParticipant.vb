Namespace Tormevo.Model
    ''' <summary>
    ''' Mock Participant record, as the view models read it.
    ''' </summary>
    Public Class MockParticipant
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property ReceiptTotalAmount As Decimal
        Public Property ComplianceBuyEBTRedemptionTransaction As ComplianceBuyEBTRedemptionTransaction
        ''' <summary>
        ''' FullName, LastName, FirstName, FullNameToPrintOnCheck and FirstNameMiddleInitial are
        ''' each set independently; none is built from another here, so a name change must update
        ''' each one.
        ''' </summary>
        Public Property FullName As String
        Public Property LastName As String
        Public Property FamilyIdentifier As String
        Public Property ComplianceBuyDetail As ComplianceBuyDetail
        ''' <summary>
        ''' The list and the singular ComplianceBuyFoodInstrumentDetail below are independent;
        ''' filling one does not fill the other.
        ''' </summary>
        Public Property ComplianceBuyFoodInstrumentDetails As List(Of ComplianceBuyFoodInstrumentDetail)
        Public Property FamilyID As Integer
        Public Property FirstUseDate As Date
        Public Property LastUseDate As Date
        ''' <summary>
        ''' Separate from the ID inherited from ModelBase; Save and
        ''' GetDatesToSpendForUnExpiredIssuedFoodInstruments use ID, not this.
        ''' </summary>
        Public Property MockParticipantID As Integer
        Public Property PaidAmount As Decimal
        Public Property PaidDate As Date
        Public Property ParticipationMonthID As Integer
        Public Property PeerGroupID As Integer
        Public Property FirstName As String
        Public Property VendorID As Integer
        Public Property ComplianceBuyFoodInstrumentDetail As ComplianceBuyFoodInstrumentDetail
        Public Property ComplianceBuyEBTRedemptionTransactionDetails As List(Of ComplianceBuyEBTRedemptionTransactionDetail)
        Public Property ComplianceBuyEBTRedemptionTransactionDetail As ComplianceBuyEBTRedemptionTransactionDetail
        Public Property FullNameToPrintOnCheck As String
        Public Property FirstNameMiddleInitial As String
        Public Property FoodInstrument As FoodInstrument
        Public Property FoodInstrumentID As Integer
        Public Property CommentThreadID As Integer?
        Public Property ctFICreationStatusID As Integer
        Public Property ExpirationDate As Date
        Public Property FoodInstrumentTypeID As Integer
        Public Property IsExcludedFromNTE As Boolean
        ''' <summary>
        ''' Passes the flag to the vendor data service unchanged and returns its tuples as they
        ''' come.
        ''' </summary>
        Public Shared Function GetMockParticipantsActiveCardDetails(IsEducationalBuy As Boolean) As List(Of Tuple(Of Integer, Integer, String, Date))
            Return DataServicesFactory.GetVendorDataService().GetMockParticipantsActiveCardDetails(IsEducationalBuy)
        End Function

        ''' <summary>
        ''' Reads a new list on each call; GetComplianceBuyParticipants below is its counterpart for
        ''' compliance buys.
        ''' </summary>
        Public Shared Function GetEducationalBuyParticipants() As List(Of MockParticipant)
            Return DataServicesFactory.GetVendorDataService().GetEducationalBuyParticipants()
        End Function

        Public Shared Function GetComplianceBuyParticipants() As List(Of MockParticipant)
            Return DataServicesFactory.GetVendorDataService().GetComplianceBuyParticipants()
        End Function

        ''' <summary>Adds the fictional participant, or updates it when it has an ID; returns its ID.</summary>
        Public Function Save() As Integer
            ' The ID the service returns is written back to this instance before it is returned,
            ' so a later Save on the same object updates rather than adds, and calls keyed on ID
            ' work afterwards.
            ID = DataServicesFactory.GetVendorDataService().SaveMockParticipant(Me)
            Return ID
        End Function
        ''' <summary>True for a fictional participant of educational buys, False for one of compliance buys.</summary>
        Public Property IsEducationalBuy As Boolean


        ''' <summary>The (first, last) days to spend of the participant's food instruments not expired yet, each pair once, earliest first.</summary>
        Public Function GetDatesToSpendForUnExpiredIssuedFoodInstruments() As List(Of Tuple(Of Date, Date))
            ' Keyed on the inherited ID, which stays 0 until Save has run for a new participant.
            Return DataServicesFactory.GetVendorDataservice().GetMockParticipantDatesToSpend(ID)
        End Function
    End Class
End Namespace
