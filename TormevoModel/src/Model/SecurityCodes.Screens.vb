Namespace Tormevo.Model

    ' More permission codes (AppPermission.Code) that screens check through SecurityManager, each enum
    ' under the name its screens use. Numbered from 970001, a hundred to an enum, so they meet neither
    ' the screens' own numeric codes (10000 to 299999) nor the codes in SecurityCodes.vb (900001 on).

    ''' <summary>Checked by IndividualDuplicateLinks.</summary>
    Public Enum SecFuncType
        X69_ExtendFamilySummaryScreenRightClickOptions_UnlinkingDuplicates = 970001
    End Enum

    ''' <summary>Checked by PrepareFamilyFoodInstruments.</summary>
    Public Enum SecurableFDR
        PrepareFamilyFoodInstrumentsChangeRx = 970101
        PrepareFamilyFoodInstrumentsEditFamilyDate
        PrepareFamilyFoodInstrumentsEditFrequency
    End Enum

    ''' <summary>Checked by MaintainCustomerServiceIssue, MedicaidBillingFileManagement.</summary>
    Public Enum SecurableItem
        FilterByClinicOrLocalAgencyOrState = 970201
        MedicaidBillingFileAcknowlegment
        SaveCustomerServiceIssue
        ViewAllLocalAgencies
        ViewConfidentailIssue
    End Enum

    ''' <summary>Checked by ClinicLookup.</summary>
    Public Enum SecurableItems
        AddClinic = 970301
        ClinicCRUD
        MaintainStaffSchedule
        MaintainStaffTraining
    End Enum

    ''' <summary>Checked by AttendanceConfirmation.</summary>
    Public Enum SecurableModule
        PC_SCANNED_DOCUMENTS = 970401
    End Enum

    ''' <summary>Checked by ManageCaseloadEligibilityData.</summary>
    Public Enum SecureFeature
        POPCaseload = 970501
    End Enum

    ''' <summary>Checked by EditWoman.</summary>
    Public Enum SecureFeatureEnum
        HasAcccessOnMergeLinkButton = 970601
    End Enum

    ''' <summary>Checked by GenerateManualFoodInstruments.</summary>
    Public Enum SecureFunctions
        ManualFoodInstrumenstPrint = 970701
        ManualFoodInstruments
    End Enum

    ''' <summary>Checked by LocalAgencyMonitoring.</summary>
    Public Enum SecureObjects
        LocalAgencyMonitoringPage = 970801
    End Enum

    ''' <summary>Checked by MonitoringVisitClosure.</summary>
    Public Enum SecureResource
        MonitoringVisit = 970901
    End Enum

    ''' <summary>Checked by CaseSanction.</summary>
    Public Enum SecureableElement
        CaseSanction_B_P = 971001
    End Enum

    ''' <summary>Checked by VendorCommunicationTemplates.</summary>
    Public Enum SecuredAction
        VendorManage_Edit = 971101
    End Enum

    ''' <summary>Checked by ApplyTemplates.</summary>
    Public Enum SecuredActions
        CM_TEMPLTAPPLYHIST = 971201
    End Enum

    ''' <summary>Checked by FoodPackageVM.</summary>
    Public Enum SecuredFeature
        FoodPackages = 971301
    End Enum

    ''' <summary>Checked by ParticipantAndProgramCharacteristicsStudy.</summary>
    Public Enum SecuredFeatures
        ParticipantAndProgramCharacteristicsStudy = 971401
    End Enum

    ''' <summary>Checked by IndividualEcoSocialSummaryControl, RiskContactSummaryControl.</summary>
    Public Enum SecuredObject
        SocialContact = 971501
        SocialView
    End Enum

    ''' <summary>Checked by RePrintManualFoodInstruments.</summary>
    Public Enum SecuredOperationIdentifiers
        GenerateManualFoodInstruments = 971601
        PrintFI
    End Enum

    ''' <summary>Checked by AutomatedProcessingTaskDetail.</summary>
    Public Enum SecuredTask
        EnableMultiThreadingTaskModificationOnAutomatedProcessTaskScheduling = 971701
        FormulaContainerCommands
    End Enum

    ''' <summary>Checked by AssociateTrainingTypeMaintenance.</summary>
    Public Enum SecurityAccessCodes
        Maintain_Training_Type = 971801
    End Enum

    ''' <summary>Checked by AppUserSearch.</summary>
    Public Enum SecurityAccessType
        AppUserEducationApproval = 971901
        AppUserMaintainDetail
        AppUserView
        ModifyRoleDetails
        SearchClinicians
        SearchSiteAdmins
        SearchWebClinicians
    End Enum

    ''' <summary>Checked by YearEndClosing.</summary>
    Public Enum SecurityActionConstants
        Save_Year_End_Results = 972001
    End Enum

    ''' <summary>Checked by TelehealthPortalDashboard.</summary>
    Public Enum SecurityActionEnum
        AppointmentView = 972101
    End Enum

    ''' <summary>Checked by RoleApproval.</summary>
    Public Enum SecurityActions
        UserDetailLimitedAdd = 972201
    End Enum

    ''' <summary>Checked by WaitListManagement.</summary>
    Public Enum SecurityAreas
        EditWaitListCallList = 972301
    End Enum

    ''' <summary>Checked by Vendor_Training_Compliance_VM.</summary>
    Public Enum SecurityCategories
        VendorTrainingAttendance_CommuncationButton = 972401
        VendorTrainingAttendance_InviteButton
        VendorTrainingAttendance_Search
        Vendor_Popup_Not_LocalAgency_Restricted
    End Enum

    ''' <summary>Checked by GenerateFNS798.</summary>
    Public Enum SecurityEventIdType
        IsForcast798Enabled = 972501
    End Enum

    ''' <summary>Checked by AppUserVM, DefineForecastComponentforFoodBasket, ExpenditureDetailListing.</summary>
    Public Enum SecurityFeature
        AdjustFundBalance = 972601
        ApproveUserEducation
        EventLogsSearchView
        UpdateExistingDefineForecastComponentsforfoodbasket
    End Enum

    ''' <summary>Checked by DualParticipationDetail, PeerGroupEvaluation.</summary>
    Public Enum SecurityFunction
        AllowMergeCndsWomen = 972701
        DualParticipation_OpenCaseFile
        FamilyView
        MassPeerGroupEvaluationChangeMassPeerGroupEvaluation
        ParticipantIndividualSearch
    End Enum

    ''' <summary>Checked by ViewFarmersAndMarkets.</summary>
    Public Enum SecurityFunctionCode
        Clinic = 972801
    End Enum

    ''' <summary>Checked by SearchFundAllocation, SearchGrant.</summary>
    Public Enum SecurityFunctionEnum
        Finance_FundAllocation_ViewPage = 972901
        Finance_Grant
    End Enum

    ''' <summary>Checked by CorporateBankingInformation, VendorBankInformation.</summary>
    Public Enum SecurityFunctionType
        Vendor = 973001
    End Enum

    ''' <summary>Checked by CreateAndMaintainInventoryProduct.</summary>
    Public Enum SecurityKeyName
        Clinic_Product = 973101
    End Enum

    ''' <summary>Checked by ManageCommunicationQueue.</summary>
    Public Enum SecurityMatrix
        ManageCommunicationQueue = 973201
    End Enum

    ''' <summary>Checked by MinimumInventoryFoodCategoryTreeNode.</summary>
    Public Enum SecurityMenuItemENUM
        EventCalendar = 973301
    End Enum

    ''' <summary>Checked by FiftyPercentAnalysis.</summary>
    Public Enum SecurityOperation
        ClinicUserUpdatePrices = 973401
    End Enum

    ''' <summary>Checked by viewFundConversion.</summary>
    Public Enum SecurityOption
        CreateAFundConversion = 973501
    End Enum

    ''' <summary>Checked by ChartOfAccounts, Vendor.</summary>
    Public Enum SecurityPermission
        ChartofAccountsUpdate = 973601
        CoreConfigurationUpdate
        VENDOR_FORMULA_SUP_UPDATE
        VENDOR_GROCERY_SUP_UPDATE
        VENDOR_PARENT_UPDATE
        VENDOR_UPDATE
    End Enum

    ''' <summary>Checked by EditFinanceDashboard, VendorGeographicAreas.</summary>
    Public Enum SecurityPermissions
        ClinicConfiguration = 973701
        EditFinanceDashboard
    End Enum

    ''' <summary>Checked by MaintainForecastComponents.</summary>
    Public Enum SecurityPrivileges
        FinanceForecastAccess = 973801
    End Enum

    ''' <summary>Checked by ManageCommunicationQueue.</summary>
    Public Enum SecurityResourceTypes
        Page_CommunicationsQueue = 973901
    End Enum

    ''' <summary>Checked by VendorPriceSurvey.</summary>
    Public Enum SecurityResources
        ApprovedPriceSurvey = 974001
        CascadePriceSurveyChanges
        FoodBasketAnalysesUpdate
        PriceSurveyAndIntake
        PriceSurveyScan
    End Enum

    ''' <summary>Checked by CreateAndMaintainOutreachOrganizations.</summary>
    Public Enum SecurityRights
        DSCLOutreachOrganization = 974101
    End Enum

    ''' <summary>Checked by VendorEvent.</summary>
    Public Enum UserSecurityAccessEnum
        AuExecVendorAppeal = 974201
        AuVendorVendorRiskAnalysis
    End Enum

    ''' <summary>Holds the SecuredModule codes that DefineRebateContract check.</summary>
    Public NotInheritable Class SecurityLegacy

        ''' <summary>Checked by DefineRebateContract.</summary>
        Public Enum SecuredModule
            ForecastingRebateContracts = 974301
            RebateContracts
        End Enum

    End Class

    ''' <summary>Holds the SecuredAction codes that ViolationDefinitions check.</summary>
    Public NotInheritable Class SecurityActionList

        ''' <summary>Checked by ViolationDefinitions.</summary>
        Public Enum SecuredAction
            Vendor_ViolationEdit_EditViolationDefinition = 974401
        End Enum

    End Class

    ''' <summary>Holds the enumSecurityResource codes that VendorTrainingEventSearch check.</summary>
    Public NotInheritable Class SecurityResource

        ''' <summary>Checked by VendorTrainingEventSearch.</summary>
        Public Enum enumSecurityResource
            ClinicAdmin = 974501
        End Enum

    End Class

End Namespace
