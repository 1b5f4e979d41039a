Namespace Tormevo.Model
    ''' <summary>
    ''' A vendor portal sign-in: the user account (AppUser) that works for a vendor or for a
    ''' corporate parent of vendors.
    ''' </summary>
    Public Class VendorPortalAppUser
        Inherits ModelBase

        Public Property AppUserID As Integer
        Public Property VendorID As Integer?
        Public Property VendorParentID As Integer?

        ''' <summary>The portal users of that vendor and/or that parent (a Nothing argument doesn't filter).</summary>
        Public Shared Function GetVendorPortalAppUsers(VendorID As Integer?, VendorParentID As Integer?) As List(Of VendorPortalAppUser)
            Return DataServicesFactory.GetVendorDataservice().GetVendorPortalAppUsers(VendorID, VendorParentID)
        End Function

        ''' <summary>Enables or disables the portal user's account.</summary>
        Public Shared Sub SetVendorPortalUserActiveFlag(IsActive As Boolean, AppUserID As Integer)
            DataServicesFactory.GetVendorDataservice().SetVendorPortalUserActiveFlag(IsActive, AppUserID)
        End Sub

        ''' <summary>Archives (or restores) the portal user's account.</summary>
        Public Shared Sub SetVendorPortalUserArchiveFlag(IsArchived As Boolean, AppUserID As Integer)
            DataServicesFactory.GetVendorDataservice().SetVendorPortalUserArchiveFlag(IsArchived, AppUserID)
        End Sub
    End Class
End Namespace
