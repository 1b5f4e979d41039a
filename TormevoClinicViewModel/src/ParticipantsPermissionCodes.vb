' Permission codes (AppPermission.Code) that the participant screens name by themselves, numbered
' from 976501 on, a hundred to an enum, after the codes of SecurityManager.Enums.vb.

''' <summary>Checked by IndividualScannedDocuments.</summary>
Public Enum Features
    Add_Scanned_Document = 976501
End Enum

''' <summary>Checked by HighRiskIndication (the high risk indication settings).</summary>
Public NotInheritable Class AccessControl

    Private Sub New()
    End Sub

    Public Enum TormevoNode
        High_Risk_Indication = 976601
    End Enum

End Class

''' <summary>Checked by HighRiskRemoval.</summary>
Public Enum UserActivity
    Vendor = 976701
End Enum

''' <summary>Checked by BreastPumpReturnVM.</summary>
Public Enum Permission
    CreateReturnAgreement = 976801
    BreastPumpReturnCaptureSignature
End Enum
