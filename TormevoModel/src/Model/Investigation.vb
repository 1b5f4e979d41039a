Namespace Tormevo.Model
    ''' <summary>
    ''' Investigation record, as the view models read it.
    ''' </summary>
    Public Class Investigation
        Inherits ModelBase

        Public Property ClosedDate As Date
        Public Property ClosedByAppUserID As Integer
        Public Property CommentThreadID As Integer?
        Public Property CaseNumber As String
        Public Property OpenedDate As Date
        Public Property ctInvestigationAssessmentID As Integer
        Public Property MonitoringVisits As List(Of MonitoringVisit)
        Public Property InventoryAudits As List(Of InventoryAudit)
        Public Property ComplianceBuys As List(Of ComplianceBuy)
        Public Property VendorID As Integer
        Public Property lkInvestigationStatusID As Integer
        ''' <summary>Why a case was opened other than by analysis (2: manual investigation).</summary>
        Public Property ctNonAnalysisOpenInvestigationReasonID As Integer?

        ''' <summary>lkInvestigationStatusID of an open case.</summary>
        Private Const OpenStatusID As Integer = 1

        Public Shared Function GetInvestigation(ID As Integer) As Investigation
            Return DataServicesFactory.GetVendorDataservice().GetInvestigation(ID)
        End Function

        ''' <summary>The vendor's open investigation case; Nothing when none is open.</summary>
        Public Shared Function GetExistingOpenInvestigation(VendorID As Integer) As Investigation
            Return DataServicesFactory.GetVendorDataservice().GetInvestigationsByVendorID(VendorID).FirstOrDefault(Function(i) i.lkInvestigationStatusID = OpenStatusID)
        End Function

        ''' <summary>The number of the vendor's next case: the vendor ID and the case's sequence, e.g. "42-003".</summary>
        Public Shared Function GetNewInvestigationCaseNumber(VendorID As Integer) As String
            Return String.Format("{0}-{1:000}", VendorID, DataServicesFactory.GetVendorDataservice().GetInvestigationsByVendorID(VendorID).Count + 1)
        End Function

        ''' <summary>The users holding that permission (e.g. SecurityModule.CaseInvestigator).</summary>
        Public Shared Function GetAppUsersAppPermission(AppPermissionID As Integer) As List(Of AppUser)
            Return DataServicesFactory.GetSecurityDataservice().GetAppUsersByAppPermission(AppPermissionID)
        End Function

        Public Function GetComments() As List(Of Comment)
            Return DataServicesFactory.GetVendorDataservice().GetComments(CommentThreadID.GetValueOrDefault())
        End Function

        ''' <summary>Stores the case; returns it with its ID.</summary>
        Public Function Save() As Investigation
            ID = DataServicesFactory.GetVendorDataservice().SaveInvestigation(Me)
            Return Me
        End Function

        ''' <summary>The risk analysis the investigation was opened from; Nothing when not opened from one.</summary>
        Public Property VendorRiskAnalysisID As Integer?
    End Class
End Namespace
