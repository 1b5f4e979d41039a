Partial Public Class SecurityManager

    ' Permission codes (AppPermission.Code) that screens name through SecurityManager itself, numbered
    ' from 976001 on, a hundred to an enum, clear of the model's named codes (900001 to 975999).

    ''' <summary>Checked by DietaryContactVM and DietaryContactHistory.</summary>
    Public Enum eSecurityValueEnum
        APP_VIEW_DIETARY_CONTACT_SCANNED_DOCUMENTS_LIST = 976001
    End Enum

    ''' <summary>Checked by EditAlternatingQuantities.</summary>
    Public Enum SecureObject
        AlternatingFoodQuantities = 976101
        AlternateFoodsTab
    End Enum

    ''' <summary>Checked by PeerGroupControl.</summary>
    Public Enum ENUM_SECT
        VN_VM_PEER_GROUP = 976201
    End Enum

    ''' <summary>Checked by RebateContractFormulaPage.</summary>
    Public Enum SecurityFunctionEnum
        ChangeRebateContractFormula = 976301
    End Enum

End Class
