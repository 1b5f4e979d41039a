Namespace Tormevo.Model.Security

    ' Permission codes (AppPermission.Code) that screens name through Tormevo.Model.Security, numbered
    ' from 975001 on, a hundred to an enum, clear of the codes in SecurityCodes.vb and SecurityCodes.Screens.vb.

    ''' <summary>Checked by MedicalDocumentationList.</summary>
    Public Enum Feature
        CMD10059 = 975001
    End Enum

    ''' <summary>Checked by EncumbranceorReserveTransactions and its FundSelector.</summary>
    Public Enum SecuredNodeEnum
        AccessEncumbrancesReserves = 975101
        AccessOtherIncome
        Vendors
    End Enum

    ''' <summary>Checked by ProcessCalcPicture.</summary>
    Public Enum Role
        ProcessFlow = 975201
    End Enum

    ''' <summary>Checked by DelayedSignatureList.</summary>
    Public Enum SecurityArea
        FeatureDelayedFoodINstrumentSignatures = 975301
    End Enum

    ''' <summary>Checked by FarmersMarketDelayedSignatureList and OpenVendorTrainingSchedule (vendor users adding themselves to training).</summary>
    Public Enum SystemFunction
        DashBoard_FarmersMarketDelayedSignatureList = 975401
        DoorwayVendorUserPlus = 975402
    End Enum

    ''' <summary>Checked by SearchApprovedFoodVM (viewing, and changing, the food categories and subcategories).</summary>
    Public Enum ApplicationFeature
        FoodCategoriesSubcategories = 975501
        FoodCategoriesSubcategoriesModify
    End Enum

    ''' <summary>
    ''' Access checks for screens that reach them through the model: the user's level for a permission
    ''' (1 view, 2 update) from AppUser, with the same system-configuration and offline-clinic rules as
    ''' the view models' SecurityManager.
    ''' </summary>
    Public NotInheritable Class SecurityManager

        Public Shared Function HasAccess(permissionCode As Integer, Optional businessLogicValue As Boolean = True) As Boolean
            Dim restricted As Boolean = SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies
            If permissionCode = AppPermission.AppPermissions.VENDOR_MANAGEMENT AndAlso Not restricted Then Return True
            If permissionCode = AppPermission.AppPermissions.EBT_HAS_ACCESS AndAlso Not SystemConfiguration.Current.IsEBTEnabled Then Return False

            Dim level As Integer = AppUser.GetAccessLevelByAppPermissionCode(permissionCode)
            Dim result As Boolean = (level = 1 OrElse level = 2) AndAlso businessLogicValue
            If permissionCode = AppPermission.AppPermissions.VENDOR_MANAGEMENT Then result = Not result
            Return result
        End Function

        Public Shared Function IsReadOnly(permissionCode As Integer, Optional businessLogicValue As Boolean = False) As Boolean
            Dim result As Boolean = AppUser.GetAccessLevelByAppPermissionCode(permissionCode) = 1 OrElse businessLogicValue
            ' A clinic checked out to an offline server is read-only to everyone on the online server.
            Dim current As Clinic = Clinic.Current
            If current IsNot Nothing AndAlso current.IsCheckedOut AndAlso Not ProxyService.DisconnectedParameters.IsOfflineServer AndAlso ProxyService.DisconnectedParameters.Online Then result = True
            Return result
        End Function

    End Class

End Namespace
