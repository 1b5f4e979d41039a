Namespace Tormevo.Model

    ''' <summary>
    ''' Case sanction record, as the view models read it.
    ''' </summary>
    Public Class CaseSanction
        Inherits ModelBase

        Public Property CaseFileID As Integer
        Public Property ClaimDueDate As Date?
        Public Property EstTermDate As String
        Public Property NotificationDate As Date?
        Public Property TotalClaimAmount As Decimal?
        Public Property ctSanctionTermID As Integer
        Public Property ctSanctionTypeID As Integer
        Public Property CommentThreadID As Integer?

        Public Shared Function Save(CaseSanction As CaseSanction) As Integer
            Return DataServicesFactory.GetVendorDataservice().SaveCaseSanction(CaseSanction)
        End Function


        ''' <summary>
        ''' Runs the disqualification of sanctioned individuals: every individual named in a case
        ''' sanction in force (notified by today and not past its estimated term date) is
        ''' disqualified.
        ''' </summary>
        Public Shared Sub SetIndividualDQTest()
            DataServicesFactory.GetVendorDataservice().ApplySanctionDisqualifications(Date.Today)
        End Sub

        ''' <summary>Takes the disqualification off every individual no case sanction in force names any more.</summary>
        Public Shared Sub RemoveIndividualDQStatus()
            DataServicesFactory.GetVendorDataservice().RemoveEndedSanctionDisqualifications(Date.Today)
        End Sub
    End Class

End Namespace
