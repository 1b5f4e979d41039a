Namespace Tormevo.Model

    ''' <summary>
    ''' A compliance buy: an investigator shops at a vendor as a fictional (mock) participant, with
    ''' food instruments or an EBT card, and the purchases are reviewed against what was redeemed.
    ''' </summary>
    Public Class ComplianceBuy
        Inherits ModelBase

        Public Property ComplianceBuyAssessment As Lookup.ComplianceBuyAssessment
        Public Property CompletedDate As Date
        Public Property CompletedByAppUserID As Integer?
        Public Property CommentThreadID As Integer
        ''' <summary>The investigation the buy belongs to; 0 when it belongs to none.</summary>
        Public Property InvestigationID As Integer
        Public Property VendorID As Integer
        ''' <summary>The mock participant whose food instruments were used; Nothing until chosen.</summary>
        Public Property MockParticipantID As Integer?
        Public Property BuyDate As Date
        ''' <summary>The food instruments used at the buy, with what the receipt says.</summary>
        Public Property ComplianceBuyDetails As List(Of ComplianceBuyDetail)

        Public Shared Function GetComplianceBuy(ID As Integer) As ComplianceBuy
            Return DataServicesFactory.GetVendorDataservice().GetComplianceBuy(ID)
        End Function

        ''' <summary>Stores the buy with its details (in its investigation, when it has one); a new buy takes its ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SaveComplianceBuy(Me)
        End Sub

        ''' <summary>The comments of the buy's comment thread.</summary>
        Public Function GetComments() As List(Of Comment)
            Return DataServicesFactory.GetVendorDataService().GetComments(CommentThreadID)
        End Function

        ''' <summary>The vendor violations assessed by the buy.</summary>
        Public Function GetAssessedVendorViolations() As List(Of VendorViolation)
            Return DataServicesFactory.GetVendorDataService().GetAssessedVendorViolations(ID)
        End Function

        ''' <summary>
        ''' The mock participants with food instruments (WithFoodInstruments) or EBT transactions
        ''' (WithEBTTransactions) at the vendor not yet in a compliance buy, used between the dates
        ''' when given.
        ''' </summary>
        Public Shared Function GetAvailableMockParticipants(VendorID As Integer, WithFoodInstruments As Boolean, WithEBTTransactions As Boolean, StartDate As Date?, EndDate As Date?) As List(Of MockParticipant)
            Return DataServicesFactory.GetVendorDataservice().GetAvailableMockParticipants(VendorID, WithFoodInstruments, WithEBTTransactions, StartDate, EndDate)
        End Function

        ''' <summary>The mock participant's EBT transactions at the vendor not yet in a compliance buy.</summary>
        Public Shared Function GetAvailableEBTRedemptionTransactions(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuyEBTRedemptionTransaction)
            Return DataServicesFactory.GetVendorDataservice().GetAvailableComplianceBuyEBTTransactions(VendorID, MockParticipantID, StartDate, EndDate)
        End Function

        ''' <summary>The mock participant's food instruments used at the vendor and not yet in a compliance buy.</summary>
        Public Shared Function GetAvailableFoodInstruments(VendorID As Integer, MockParticipantID As Integer, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuyDetail)
            Return DataServicesFactory.GetVendorDataservice().GetAvailableComplianceBuyFoodInstruments(VendorID, MockParticipantID, StartDate, EndDate)
        End Function

        ''' <summary>The user (investigator) of that ID.</summary>
        Public Shared Function GetPersonByID(AppUserID As Integer) As AppUser
            Return DataServicesFactory.GetSecurityDataservice().GetUser(AppUserID)
        End Function

        ''' <summary>
        ''' Numbers the buy's food instruments on the central server and saves them; returns the
        ''' serial range as "first-last".
        ''' </summary>
        Public Shared Function GenerateFoodInstrumentForComplianceBuy(FoodInstruments As List(Of FoodInstrument), IsEBTEnabled As Boolean) As String
            Return GenerateFoodInstrumentForComplianceBuy(1, FoodInstruments, IsEBTEnabled)
        End Function

        ''' <summary>The same on that server (a disconnected clinic's own).</summary>
        Public Shared Function GenerateFoodInstrumentForComplianceBuy(ServerID As Integer, FoodInstruments As List(Of FoodInstrument), IsEBTEnabled As Boolean) As String
            Return DataServicesFactory.GetVendorDataService().GenerateFoodInstrumentForComplianceBuy(ServerID, FoodInstruments, IsEBTEnabled)
        End Function


        ''' <summary>The EBT redemption transactions of mock participants paid to the vendor within the dates (either end open when Nothing).</summary>
        Public Shared Function SearchForRedeemedEBTTransactionDetails(VendorID As Integer?, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuySearchResult)
            Return DataServicesFactory.GetVendorDataservice().SearchComplianceBuyItems(VendorID, StartDate, EndDate, True, True)
        End Function

        ''' <summary>The EBT transactions of mock participants at the vendor within the dates that were not paid.</summary>
        Public Shared Function SearchForNonRedeemedEBTTransactionDetails(VendorID As Integer?, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuySearchResult)
            Return DataServicesFactory.GetVendorDataservice().SearchComplianceBuyItems(VendorID, StartDate, EndDate, False, True)
        End Function

        ''' <summary>The food instruments of mock participants redeemed at the vendor within the dates.</summary>
        Public Shared Function SearchForRedeemedFoodInstruments(VendorID As Integer?, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuySearchResult)
            Return DataServicesFactory.GetVendorDataservice().SearchComplianceBuyItems(VendorID, StartDate, EndDate, True, False)
        End Function

        ''' <summary>The food instruments of mock participants usable within the dates and not redeemed.</summary>
        Public Shared Function SearchForNonRedeemedFoodInstruments(VendorID As Integer?, StartDate As Date?, EndDate As Date?) As List(Of ComplianceBuySearchResult)
            Return DataServicesFactory.GetVendorDataservice().SearchComplianceBuyItems(VendorID, StartDate, EndDate, False, False)
        End Function
    End Class

End Namespace
