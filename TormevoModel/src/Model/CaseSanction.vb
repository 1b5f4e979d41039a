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

    End Class

End Namespace
