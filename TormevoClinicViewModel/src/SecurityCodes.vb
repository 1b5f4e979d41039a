' Permission codes (AppPermission.Code) checked by screens that don't import Tormevo.Model, so they sit in
' the view models' own namespace. Numbered with the model's application codes (SecurityCodes.Application.vb, 981001 on).

''' <summary>Checked by InStateClinicToClinicTransfer.</summary>
Public Enum AccessPermissionIDEnum
    ReceivingClinicFamilyPushFamily = 981201
End Enum

''' <summary>Checked by LocalAgencySearch.</summary>
Public Enum AppFeature
    Maintain_Local_Agencies_View = 981301
    Maintain_Local_Agencies_Add
    Maintain_Local_Agencies_Edit
    Manage_Staff_Training
End Enum
