' Shared permission checks that turn the current user's access level for a code into yes-or-no
' answers. Each check combines the level with a caller's business-logic flag and, for some codes,
' system configuration or the offline state of the current clinic.
Imports Tormevo.Model
Imports Tormevo.ProxyService

Public Class SecurityManager

  Public Shared Function HasAccess(ByVal permissionCode As Integer, Optional ByVal businessLogicValue As Boolean = True) As Boolean
    Select Case permissionCode
      ' Unrestricted vendor management is open to everyone; when restricted, the level result is
      ' inverted below, so holders of View or Update are refused.
      Case Tormevo.Model.AppPermission.AppPermissions.VENDOR_MANAGEMENT
        If SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies = False Then Return True
      Case Tormevo.Model.AppPermission.AppPermissions.EBT_HAS_ACCESS
        ' With EBT disabled no user has access.
        If SystemConfiguration.Current.IsEBTEnabled = False Then Return False
    End Select

    Dim rtnValue As Boolean = AppUser.GetAccessLevelByAppPermissionCode(permissionCode) = AccessLevelEnum.View Or AppUser.GetAccessLevelByAppPermissionCode(permissionCode) = AccessLevelEnum.Update
    ' The business flag can only narrow access, never grant it.
    If rtnValue Then rtnValue = businessLogicValue

    Select Case permissionCode
      Case Tormevo.Model.AppPermission.AppPermissions.VENDOR_MANAGEMENT
        If SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies Then rtnValue = Not rtnValue
    End Select

    Return rtnValue

  End Function

  Public Shared Function HasUpdateAccess(ByVal permissionCode As Integer, Optional ByVal businessLogicValue As Boolean = True) As Boolean
    ' Only the Update level counts; View alone is refused.
    Dim rtnValue As Boolean = AppUser.GetAccessLevelByAppPermissionCode(permissionCode) = AccessLevelEnum.Update
    If rtnValue Then rtnValue = businessLogicValue
    Return rtnValue
  End Function

  Public Shared Function IsReadOnly(ByVal permissionCode As Integer, Optional ByVal businessLogicValue As Boolean = False) As Boolean
    Dim rtnValue As Boolean = AppUser.GetAccessLevelByAppPermissionCode(permissionCode) = AccessLevelEnum.View
    ' View makes it read only; otherwise the caller's flag decides, so the flag can only add
    ' read-only.
    If rtnValue = False Then rtnValue = businessLogicValue

    'Everything is read only for user in an offline agency
    Dim currentClinic As Model.Clinic = Nothing
    If IsNothing(Model.Clinic.Current) = False Then currentClinic = Model.Clinic.Current
    ' A checked-out clinic viewed online from a server that is not the offline server is read only
    ' whatever the level.
    If currentClinic IsNot Nothing AndAlso currentClinic.IsCheckedOut AndAlso DisconnectedParameters.IsOfflineServer = False AndAlso DisconnectedParameters.Online Then
      rtnValue = True
    End If

    Return rtnValue
  End Function

  Public Shared Function IsFieldLocked(ByVal permissionCode As Integer, Optional ByVal businessLogicValue As Boolean = False) As Boolean
    Dim rtnValue As Boolean = False

    Dim allowBypass As Boolean = AppUser.GetAllowLockedFieldOverrideByAppPermissionCode(permissionCode)
    ' An override permission always unlocks; without it the caller's flag decides.
    If allowBypass = False Then rtnValue = businessLogicValue

    Return rtnValue
  End Function

End Class
