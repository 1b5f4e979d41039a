Namespace Tormevo.Model

    ''' <summary>
    ''' Case investigator record, as the view models read it.
    ''' </summary>
    Public Class CaseInvestigator
        Inherits ModelBase

        Public Property AppUserID As Integer
        Public Property CaseInvestigationID As Integer

        Public Shared Function Save(CaseInvestigator As CaseInvestigator) As Integer
            ' The returned ID is stored on the argument first, so the caller's object keeps it.
            CaseInvestigator.ID = DataServicesFactory.GetVendorDataservice().SaveCaseInvestigator(CaseInvestigator)
            Return CaseInvestigator.ID
        End Function

        ''' <summary>
        ''' This deletes by investigation ID, not by an investigator's own ID.
        ''' </summary>
        Public Shared Sub DeleteCaseInvestigators(CaseInvestigationID As Integer)
            DataServicesFactory.GetVendorDataservice().DeleteCaseInvestigators(CaseInvestigationID)
        End Sub

    End Class

End Namespace
