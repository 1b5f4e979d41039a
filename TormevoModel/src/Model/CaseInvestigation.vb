Namespace Tormevo.Model

    ''' <summary>
    ''' Case investigation record, as the view models read it.
    ''' </summary>
    Public Class CaseInvestigation
        Inherits ModelBase

        Public Property CaseFileID As Integer
        Public Property CivilRightsIndicator As Boolean
        Public Property CommentThreadID As Integer?
        ''' <summary>
        ''' The raw reason ID, kept beside the CaseInvestigationReason lookup object; this class
        ''' does not keep the two in step.
        ''' </summary>
        Public Property ctCaseInvestigationReasonID As Integer
        Public Property CaseInvestigationReason As Lookup.CaseInvestigationReason

        ''' <summary>
        ''' This returns the saved ID without assigning it to the argument's ID.
        ''' </summary>
        Public Shared Function Save(CaseInvestigation As CaseInvestigation) As Integer
            Return DataServicesFactory.GetVendorDataservice().SaveCaseInvestigation(CaseInvestigation)
        End Function

        ''' <summary>
        ''' The investigators are read through the vendor data service by investigation ID.
        ''' </summary>
        Public Shared Function GetInvestigators(CaseInvestigationID As Integer) As List(Of CaseInvestigator)
            Return DataServicesFactory.GetVendorDataservice().GetCaseInvestigators(CaseInvestigationID)
        End Function

    End Class

End Namespace
