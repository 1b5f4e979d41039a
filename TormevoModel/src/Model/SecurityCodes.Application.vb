Namespace Tormevo.Model

    ' More permission codes (AppPermission.Code) that screens check through SecurityManager, each enum
    ' under the name its screens use. Numbered from 981001, a hundred to an enum, so they meet neither
    ' the screens' own numeric codes (10000 to 299999) nor the codes in SecurityCodes.vb and SecurityCodes.Screens.vb.

    ''' <summary>Checked by VendorAlerts.</summary>
    Public Enum AccessCode
        VENDOR_OVERVIEW = 981001
    End Enum

    ''' <summary>Checked by VendorPortalVendorSearch.</summary>
    Public Enum AccessDesignationEnum
        ManageVendorPortalUsers = 981101
    End Enum

    ''' <summary>Checked by VendorParent.</summary>
    Public Enum AppPermissionEnum
        vendor_parent_add_contact = 981401
        vendor_parent_edit_contact
        vendor_parent_edit_owner
    End Enum

    ''' <summary>Checked by ClinicWICStaffSearch, DietaryContactContent.</summary>
    Public Enum AppPermissions
        CreateAndMaintainClinic = 981501
        CreateAndMaintainLocalAgency
        DietaryContact_Update
    End Enum

    ''' <summary>Checked by ViolationDefinition.</summary>
    Public Enum ApplicationAction
        CFGVNNDL = 981601
    End Enum

    ''' <summary>Holds the codes that BatchProcessDetail and ReturnFormulaVM check.</summary>
    Public NotInheritable Class ApplicationPermission

        ''' <summary>Checked by ReturnFormulaVM.</summary>
        Public Const ViewScannedDocRecord As Integer = 981701

        ''' <summary>Checked by BatchProcessDetail.</summary>
        Public Enum PermissionEnum
            EditScheduledProcesses = 981702
        End Enum

    End Class

End Namespace
