Namespace Tormevo.Model

    ' Permission codes (AppPermission.Code) that screens check by name through SecurityManager. The
    ' screens' own numeric codes run from 10000 to 299999; these named ones are numbered from 900001 so
    ' they never meet those. A role grants one by holding an AppPermission of that Code.

    ''' <summary>Security areas of the customer-service issue screens.</summary>
    Public Enum SecureAreas
        CustomerServiceIssue = 900001
        CustomerServiceIssueConfidential
        CustomerServiceIssue_Assignment
        CustomerServiceIssue_Association
    End Enum

    ''' <summary>Secured items checked by clinic, inventory and vendor screens.</summary>
    Public Enum SecurityItems
        Clinic_HoursOfOperationTemplates = 900101
        EnforcementInvestigation
        Inventory_Product_Item_Inventory
        LocalAgency
        Vendor
    End Enum

    ''' <summary>Participant-services tasks shown on the summary control.</summary>
    Public Enum SecurityTask
        Acculturation = 900201
        AlterAddFamilyData
        CarePlanGoals
        ClinicalAnthropometricVitals
        ClinicalRisk
        Diet24Hour
        Health
        IndividualMedical
        NICWICImmunization
        NutritionalEducation
        Referral
    End Enum

    ''' <summary>Vendor functions secured one by one.</summary>
    Public Enum AppFunctionCodeType
        VendorAuthorizedStates = 900301
        VendorBasicFormula
        VendorBasicGrocery
        VendorContact
        VendorOwner
    End Enum

    ''' <summary>Whole modules secured by one code.</summary>
    Public Enum SecurityModules
        BA = 900401
    End Enum

    ''' <summary>IDs (NavPage.ID) of the participant-services pages the clinic dashboard opens.</summary>
    Public Enum NavPages
        ReportCard = 900501
        ChildEnrollment
        WomensHealthExam
        DiagnosticIDChild
        DiagnosticIDWoman
        DiagnosticIDQuestionnaire
    End Enum

    ''' <summary>Whole finance modules secured by one code.</summary>
    Public Enum SystemModules
        ManageStateAgencyInvoices = 987001
    End Enum

    ''' <summary>Finance closing operations secured one by one.</summary>
    Public Enum PermissionCollections
        CloseMonth = 987101
        ManageFundYearEndClosing
        ManageFundYearEndClosingOtherFunds
    End Enum

    ''' <summary>Inventory request forms and searches secured one by one.</summary>
    Public Enum InventoryFormAction
        ClinicOrderRequestSearch = 987201
        ClinicOrderRequestCreate
        ClinicProductInventorySearch
        ProductSearch
    End Enum

End Namespace
