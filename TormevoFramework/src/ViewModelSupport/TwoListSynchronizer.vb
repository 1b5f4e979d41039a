''' <summary>
''' Keeps a target list in step with a master list. A view model holds one (RoleApproval keeps
''' one for its selected local agencies and clinics) while no screen drives it yet.
''' </summary>
Public Class TwoListSynchronizer
End Class
