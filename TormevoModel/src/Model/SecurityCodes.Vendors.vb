Namespace Tormevo.Model

    ' More permission codes (AppPermission.Code) that the vendor screens check through SecurityManager,
    ' each enum under the name its screens use. Numbered from 986001, a hundred to an enum, so they meet
    ' none of the codes in the other SecurityCodes files.

    ''' <summary>Checked by ModifyRebateContract.</summary>
    Public Enum TormevoApps
        DefineRebateContract = 986001
    End Enum

    ''' <summary>Checked by GenerateRebateInvoice.</summary>
    Public Enum UnitedStates
        SNAP = 986101
    End Enum

    ''' <summary>Checked by VendorPriceSurveySearch.</summary>
    Public Enum WorkflowOperation
        VendorPriceSurveySearchVendorPriceSurveys = 986201
        OpenPriceSurveyFromSearchResults
        OpenFoodBasketAnalysisFromSearchResults
        VendorAssignmentsAllLocalAgencies
    End Enum

End Namespace
