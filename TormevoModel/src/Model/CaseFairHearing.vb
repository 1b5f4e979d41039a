Namespace Tormevo.Model

    ''' <summary>
    ''' Case fair hearing record, as the view models read it.
    ''' </summary>
    Public Class CaseFairHearing
        Inherits ModelBase

        Public Property CaseFileID As Integer
        Public Property CommentThreadID As Integer?
        Public Property HearingDate As Date
        Public Property Location As String
        Public Property RulingOfficer As String
        Public Property lkSanctionStatusID As Integer?

        ''' <summary>
        ''' This returns the ID from the vendor data service but leaves CaseFairHearing.ID
        ''' unchanged, unlike CaseInvestigator.Save.
        ''' </summary>
        Public Shared Function Save(CaseFairHearing As CaseFairHearing) As Integer
            Return DataServicesFactory.GetVendorDataservice().SaveCaseFairHearing(CaseFairHearing)
        End Function

    End Class

End Namespace
