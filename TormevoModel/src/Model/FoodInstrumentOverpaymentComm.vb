Namespace Tormevo.Model

    ''' <summary>
    ''' The notice of a food instrument overpayment sent to its vendor: printed, e-mailed or both,
    ''' by whom, for which state agency and for what amount.
    ''' </summary>
    Public Class FoodInstrumentOverpaymentComm
        Inherits ModelBase

        Public Property FoodInstrumentID As Integer
        Public Property SentByAppUserID As Integer?
        Public Property StateAgencyID As Integer?
        Public Property IsPrinted As Boolean
        Public Property IsEmailed As Boolean
        Public Property Amount As Decimal?
        Public Property SentDate As Date

        ''' <summary>
        ''' Records the notices sent: one for each food instrument (overpayment ID) of the amounts,
        ''' printed when among PrintedIDs and e-mailed when among EmailedIDs.
        ''' </summary>
        Public Shared Sub SaveFoodInstrumentsCommunication(AppUserID As Integer?, StateAgencyID As Integer?, PrintedIDs As List(Of Integer), EmailedIDs As List(Of Integer), Amounts As Dictionary(Of Integer, Decimal?))
            Dim _Notices = Amounts.Select(Function(_A) New FoodInstrumentOverpaymentComm With {.FoodInstrumentID = _A.Key, .SentByAppUserID = AppUserID, .StateAgencyID = StateAgencyID,
                                                                                               .IsPrinted = PrintedIDs IsNot Nothing AndAlso PrintedIDs.Contains(_A.Key),
                                                                                               .IsEmailed = EmailedIDs IsNot Nothing AndAlso EmailedIDs.Contains(_A.Key),
                                                                                               .Amount = _A.Value, .SentDate = Date.Now}).ToList()
            DataServicesFactory.GetVendorDataservice().SaveFoodInstrumentOverpaymentComms(_Notices)
        End Sub

    End Class

End Namespace
