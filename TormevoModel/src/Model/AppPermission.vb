Namespace Tormevo.Model

    ''' <summary>
    ''' App permission record, as the view models read it.
    ''' </summary>
    Public Class AppPermission
        Inherits ModelBase

        Public Property AppPermissionCode As String
        Public Property AppPermissionParentID As Integer
        Public Property AppPermissionTypeID As Integer
        Public Property Description As String
        Public Property NavModuleID As Integer?
        Public Property NavPageID As Integer?

        ''' <summary>The permission's number, the one SecurityManager and the screens check.</summary>
        Public Property PermissionCode As Integer
        ''' <summary>What a role grants: 1 view, 2 update.</summary>
        Public Property AccessLevel As Integer
        Public Property AllowLockedFieldOverride As Boolean
        Public Property ctNavModuleID As Integer

        ' Every permission, system tasks included.
        Public Function GetAllAppPermissions() As List(Of Tormevo.Model.AppPermission)
            Return DataServicesFactory.GetSecurityDataservice().GetAllAppPermissionsAndSystemTasks()
        End Function

        ' Named permission codes (numbered as in SecurityCodes.vb).
        Public Const ManageEducation As Integer = 900701
        Public Const ApproveEducation As Integer = 900702
        Public Const FinanceFundConversion As Integer = 900703
        Public Const Vendor_Risk_Analysis As Integer = 900704
        Public Const ManageAllClinicians As Integer = 900705
        Public Const SystemSettings_RevSettings_RevVendorRishAnalysis_MaintainVendorRiskAnalysis As Integer = 900706
        Public Const SystemSettings_RevSettings_RevVendorRishAnalysis_SelectVendorRiskAnalysisCriteria As Integer = 900707

        Public Enum Code
            AdjunctProgramVerification = 900711
            ManageLicensure
        End Enum

        Public Enum CodeEnum
            OverrideViewingAssessMonthViolations = 900721
            UpdateComplianceBuy
        End Enum

        Public Enum AppPermissions
            VENDOR_MANAGEMENT = 900731
            EBT_HAS_ACCESS
        End Enum

        Public Enum AppPermissionCodes
            DashboardViewPermissionCode = 900741
            SelectLocationViewPermissionCode
        End Enum

        ''' <summary>Parent permission codes whose child permissions screens list.</summary>
        Public Enum appPermission
            ''' <summary>Parent of the update data tools (children 200043 on, UpdateDataItemBase).</summary>
            UpdateDataTools = 900751
        End Enum

    End Class

End Namespace
