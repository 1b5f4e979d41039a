Namespace Tormevo.Model

    ' Permission codes (AppPermission.Code) that screens name as Privilege, PrivilegeConstants and
    ' through PermissionCheck, numbered from 985001 on, a hundred to an enum, clear of the other
    ' SecurityCodes files.

    ''' <summary>Checked by MonitoringFunctionalAreas.</summary>
    Public Enum Privilege
        Cards = 985001
    End Enum

    ''' <summary>Checked by VendorPriceSurveys.</summary>
    Public Enum PrivilegeConstants
        Vendors = 985101
        PriceSurveyUpload
    End Enum

    ''' <summary>
    ''' Can-execute checks for commands that open a screen: True when the user may view the screen
    ''' at that address (its permission code, below).
    ''' </summary>
    Public NotInheritable Class PermissionCheck

        Public Enum ScreenAddress
            Batch_eligibility_upload_process_screen = 985201
            Receipts_and_disbursements_processing_screen
            Clinic_closeout_process_screen
            Vendor_closeout_process_screen
            Security_closeout_process_screen
            Withdrawal_file_create_and_broadcast_screen
            Medicaid_billing_screen
        End Enum

        Private Sub New()
        End Sub

        Public Shared Function CheckAccessToAddress(address As ScreenAddress) As Boolean
            Return Security.SecurityManager.HasAccess(address)
        End Function

        Public Shared Function CheckAccessToAddress_Batch_eligibility_upload_process_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Batch_eligibility_upload_process_screen)
        End Function

        Public Shared Function CheckAccessToAddress_Receipts_and_disbursements_processing_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Receipts_and_disbursements_processing_screen)
        End Function

        Public Shared Function CheckAccessToAddress_Clinic_closeout_process_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Clinic_closeout_process_screen)
        End Function

        Public Shared Function CheckAccessToAddress_Vendor_closeout_process_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Vendor_closeout_process_screen)
        End Function

        Public Shared Function CheckAccessToAddress_Security_closeout_process_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Security_closeout_process_screen)
        End Function

        Public Shared Function CheckAccessToAddress_Withdrawal_file_create_and_broadcast_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Withdrawal_file_create_and_broadcast_screen)
        End Function

        Public Shared Function CheckAccessToAddress_Medicaid_billing_screen(param As Object) As Boolean
            Return CheckAccessToAddress(ScreenAddress.Medicaid_billing_screen)
        End Function

    End Class

End Namespace
