' Holds system-wide configuration values for a bound view, as a view model derived from
' ViewModelBase. The values cover links, feature flags, FM program options, mail and proxy
' endpoints, purge, vendor portal, EBT and telehealth settings. Most properties share one setter
' pattern: compare the new value with the backing field through Object.Equals, and only when they
' differ store it, call SetPageDirty(True) and raise PropertyChanged, so real edits mark the page
' unsaved while rebinding an unchanged value does not. Label and tooltip properties read text from
' StringTable, and a few members read shared configuration or the common data service directly.
' The constructor sets up MessageBoxVM and error listening, then calls LoadData and sets the help
' link.
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports System.ComponentModel
Imports Tormevo.Framework
Imports Tormevo.Framework.Services
Imports System.Reflection

'Administer global setting to display Non-Discrimination, EEO, ENE links

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

#Region "Variables"  'MODEL: Variables that contain data from the database

    ''' <summary>
    ''' Both visibility flags start True. Field initializers run before the constructor body, so
    ''' whatever LoadData assigns replaces these defaults.
    ''' </summary>
    Private m_IsSSNVisible As Boolean = True
    Private m_IsMilitaryStatusVisible As Boolean = True
    ''' <summary>
    ''' The calendar lists start empty rather than Nothing, so callers can enumerate or add to them
    ''' without a null check.
    ''' </summary>
    Private m_CalendarMonths As New List(Of String)
    Private m_CalendarDays As New List(Of Integer)
    Private m_DaysOfWeek As New List(Of DayOfWeek)
    Private m_BlackoutDates As New List(Of Date)
    ''' <summary>
    ''' Today.Year is read once, when the instance is created. An instance kept open across a year
    ''' change still holds the earlier year until something assigns it again.
    ''' </summary>
    Private m_DisplayYear As Integer = Today.Year
    Private m_VisibleOnlyforAlabama As Boolean
    ''' <summary>
    ''' Defaults to True, unlike the other Boolean flags here, which take the language default of
    ''' False.
    ''' </summary>
    Private m_CanIssueFromFormulaWarehouse As Boolean = True
    ''' <summary>
    ''' Nullable with a starting value of 3. A later Nothing is distinct from 0 and means no value
    ''' is set.
    ''' </summary>
    Private m_PlaceCAPOrderInAdvanceDays As Integer? = 3

#End Region  'MODEL: Variables that contain data from the database

#Region "Properties"
    ''' <summary>
    ''' String comparison through Object.Equals is ordinal and case-sensitive. Changing only the
    ''' letter case counts as an edit and dirties the page, and Nothing and "" are treated as
    ''' different values.
    ''' </summary>
    Public Property NonDiscriminationLink As String
        Get
            Return m_NonDiscriminationLink
        End Get
        Set
            ' Skipping the body when nothing changed keeps programmatic reloads of the same value
            ' from flagging the page as modified or firing needless notifications.
            If Not Object.Equals(m_NonDiscriminationLink, Value) Then
                m_NonDiscriminationLink = Value
                ' The page is marked dirty before PropertyChanged is raised, so any handler
                ' reacting to the notification already sees the unsaved state.
                SetPageDirty(True)
                RaisePropertyChanged("NonDiscriminationLink")
            End If
        End Set
    End Property

    Public Property EEOLink As String
        Get
            Return m_EEOLink
        End Get
        Set
            If Not Object.Equals(m_EEOLink, Value) Then
                m_EEOLink = Value
                SetPageDirty(True)
                RaisePropertyChanged("EEOLink")
            End If
        End Set
    End Property

    Public Property ENELink As String
        Get
            Return m_ENELink
        End Get
        Set
            If Not Object.Equals(m_ENELink, Value) Then
                m_ENELink = Value
                SetPageDirty(True)
                RaisePropertyChanged("ENELink")
            End If
        End Set
    End Property

    Public Property VendorGuidanceLink As String
        Get
            Return m_VendorGuidanceLink
        End Get
        Set
            If Not Object.Equals(m_VendorGuidanceLink, Value) Then
                m_VendorGuidanceLink = Value
                SetPageDirty(True)
                RaisePropertyChanged("VendorGuidanceLink")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals on two boxed Booleans compares their values. Re-ticking a flag to the state it
    ''' already has is a no-op for every guarded Boolean setter below.
    ''' </summary>
    Public Property IncludeActualInGrossObligationEstimate As Boolean
        Get
            Return m_IncludeActualInGrossObligationEstimate
        End Get
        Set
            If Not Object.Equals(m_IncludeActualInGrossObligationEstimate, Value) Then
                m_IncludeActualInGrossObligationEstimate = Value
                SetPageDirty(True)
                RaisePropertyChanged("IncludeActualInGrossObligationEstimate")
            End If
        End Set
    End Property

    Public Property AllocatetoFood As Boolean
        Get
            Return m_AllocatetoFood
        End Get
        Set
            If Not Object.Equals(m_AllocatetoFood, Value) Then
                m_AllocatetoFood = Value
                SetPageDirty(True)
                RaisePropertyChanged("AllocatetoFood")
            End If
        End Set
    End Property

    Public Property AllocatetoNSA As Boolean
        Get
            Return m_AllocatetoNSA
        End Get
        Set
            If Not Object.Equals(m_AllocatetoNSA, Value) Then
                m_AllocatetoNSA = Value
                SetPageDirty(True)
                RaisePropertyChanged("AllocatetoNSA")
            End If
        End Set
    End Property

    Public Property AuditInformation As String
        Get
            Return m_AuditInformation
        End Get
        Set
            If Not Object.Equals(m_AuditInformation, Value) Then
                m_AuditInformation = Value
                SetPageDirty(True)
                RaisePropertyChanged("AuditInformation")
            End If
        End Set
    End Property

    Public Property VisibleOnlyforAlabama As Boolean
        Get
            Return m_VisibleOnlyforAlabama
        End Get
        Set
            If Not Object.Equals(m_VisibleOnlyforAlabama, Value) Then
                m_VisibleOnlyforAlabama = Value
                SetPageDirty(True)
                RaisePropertyChanged("VisibleOnlyforAlabama")
            End If
        End Set
    End Property

    Public Property PhalconIntegrated As Boolean
        Get
            Return m_PhalconIntegrated
        End Get
        Set
            If Not Object.Equals(m_PhalconIntegrated, Value) Then
                m_PhalconIntegrated = Value
                SetPageDirty(True)
                RaisePropertyChanged("PhalconIntegrated")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Stored as one string with no parsing or validation here, so any text the view supplies is
    ''' kept as entered.
    ''' </summary>
    Public Property GeographicAreaStates As String
        Get
            Return m_GeographicAreaStates
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_GeographicAreaStates, value) Then
                m_GeographicAreaStates = value
                SetPageDirty(True)
                RaisePropertyChanged("GeographicAreaStates")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The field holds a fraction while the view shows a percentage. Entering 25 stores 0.25 and
    ''' reading returns 0.25 * 100 = 25. Entering 12.5 stores 0.125.
    ''' </summary>
    Public Property MinStateMatchingFMAdminPercent As Decimal
        Get
            Return m_MinStateMatchingFMAdminPercent * 100
        End Get
        Set(ByVal value As Decimal)
            ' The comparison is made in stored units (value / 100), so re-entering the same
            ' percentage does not dirty the page. Decimal equality ignores trailing zeros, so 25
            ' and 25.00 both give 0.25 and count as equal.
            If Not Object.Equals(m_MinStateMatchingFMAdminPercent, value / 100) Then
                m_MinStateMatchingFMAdminPercent = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("MinStateMatchingFMAdminPercent")
            End If
        End Set
    End Property

    Public Property SystemTitle As String
        Get
            Return m_SystemTitle
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_SystemTitle, value) Then
                m_SystemTitle = value
                SetPageDirty(True)
                RaisePropertyChanged("SystemTitle")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed on each read with no backing field. It calls the common data service every time it
    ''' is read and raises no change notification of its own.
    ''' </summary>
    Public ReadOnly Property IsStateNC As Boolean
        Get
            ' Take(1) yields at most one agency, so SingleOrDefault returns that first agency or
            ' Nothing and never fails because of multiple results.
            Dim m_State = DataServicesFactory.GetCommonDataservice.GetStateAgencies.Take(1).SingleOrDefault
            ' The result is True only when the first agency returned has StateID equal to 17.
            Return m_State.StateID = 17
        End Get
    End Property

    ''' <summary>
    ''' Shared, so it can be called without an instance. It passes through the current
    ''' SystemConfiguration value unchanged.
    ''' </summary>
    Public Shared Function GetCustomSpellCheckDictionaryPaths() As String
        Return SystemConfiguration.Current.CustomSpellCheckDictionaryPaths
    End Function

    ''' <summary>
    ''' Like the spell-check paths, this reads SystemConfiguration.Current on every call rather than
    ''' a value cached in this view model.
    ''' </summary>
    Public Shared Function GetSigPadType() As String
        Return SystemConfiguration.Current.SelectedSigPadType
    End Function

    ''' <summary>
    ''' The Boolean settings from here to AllowDuplicateIndividualLinking are independent flags. No
    ''' setter here changes another flag or forces a dependent value.
    ''' </summary>
    Public Property ExamineFMFunds As Boolean
        Get
            Return m_ExamineFMFunds
        End Get
        Set
            If Not Object.Equals(m_ExamineFMFunds, Value) Then
                m_ExamineFMFunds = Value
                SetPageDirty(True)
                RaisePropertyChanged("ExamineFMFunds")
            End If
        End Set
    End Property

    Public Property IsUPCLevelPriceSurvey As Boolean
        Get
            Return m_IsUPCLevelPriceSurvey
        End Get
        Set
            If Not Object.Equals(m_IsUPCLevelPriceSurvey, Value) Then
                m_IsUPCLevelPriceSurvey = Value
                SetPageDirty(True)
                RaisePropertyChanged("IsUPCLevelPriceSurvey")
            End If
        End Set
    End Property
    Public Property ShowActiveRecords As Boolean
        Get
            Return m_ShowActiveRecords
        End Get
        Set
            If Not Object.Equals(m_ShowActiveRecords, Value) Then
                m_ShowActiveRecords = Value
                SetPageDirty(True)
                RaisePropertyChanged("ShowActiveRecords")
            End If
        End Set
    End Property

    Public Property UtilizeEndofTheMonthForCertEndDate As Boolean
        Get
            Return m_UtilizeEndofTheMonthForCertEndDate
        End Get
        Set
            If Not Object.Equals(m_UtilizeEndofTheMonthForCertEndDate, Value) Then
                m_UtilizeEndofTheMonthForCertEndDate = Value
                SetPageDirty(True)
                RaisePropertyChanged("UtilizeEndofTheMonthForCertEndDate")
            End If
        End Set
    End Property

    Public Property AllowDuplicateIndividualLinking As Boolean
        Get
            Return m_AllowDuplicateIndividualLinking
        End Get
        Set
            If Not Object.Equals(m_AllowDuplicateIndividualLinking, Value) Then
                m_AllowDuplicateIndividualLinking = Value
                SetPageDirty(True)
                RaisePropertyChanged("AllowDuplicateIndividualLinking")
            End If
        End Set
    End Property


    Public Property IsYearInterval As Boolean
        Get
            Return m_IsYearInterval
        End Get
        Set
            If Not Object.Equals(m_IsYearInterval, Value) Then
                m_IsYearInterval = Value
                SetPageDirty(True)
                RaisePropertyChanged("IsYearInterval")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Date values are compared by their full date-and-time value. A value on the same day
    ''' but with a different time counts as a change, and clearing an already empty value does
    ''' nothing.
    ''' </summary>
    Public Property VendorContractEndDate As Date?
        Get
            Return m_VendorContractEndDate
        End Get
        Set
            If Not Object.Equals(m_VendorContractEndDate, Value) Then
                m_VendorContractEndDate = Value
                SetPageDirty(True)
                RaisePropertyChanged("VendorContractEndDate")
            End If
        End Set
    End Property

    Public Property IsPerctRecordCount As Boolean
        Get
            Return m_IsPerctRecordCount
        End Get
        Set
            If Not Object.Equals(m_IsPerctRecordCount, Value) Then
                m_IsPerctRecordCount = Value
                SetPageDirty(True)
                RaisePropertyChanged("IsPerctRecordCount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Although the name reads like a number, this is a String with no numeric parsing or range
    ''' check here, so any text is stored as given.
    ''' </summary>
    Public Property PercentHighRisk As String
        Get
            Return m_PercentHighRisk
        End Get
        Set
            If Not Object.Equals(m_PercentHighRisk, Value) Then
                m_PercentHighRisk = Value
                SetPageDirty(True)
                RaisePropertyChanged("PercentHighRisk")
            End If
        End Set
    End Property

    Public Property IsExemptSpecialorMedicalFood As Boolean
        Get
            Return m_IsExemptSpecialorMedicalFood
        End Get
        Set
            If Not Object.Equals(m_IsExemptSpecialorMedicalFood, Value) Then
                m_IsExemptSpecialorMedicalFood = Value
                SetPageDirty(True)
                RaisePropertyChanged("IsExemptSpecialorMedicalFood")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The participant-category strings, this one through Child, are stored exactly as entered,
    ''' with no trimming or format check. An edit that only adds a space still counts as a change.
    ''' </summary>
    Public Property PregnantWoman As String
        Get
            Return m_PregnantWoman
        End Get
        Set
            If Not Object.Equals(m_PregnantWoman, Value) Then
                m_PregnantWoman = Value
                SetPageDirty(True)
                RaisePropertyChanged("PregnantWoman")
            End If
        End Set
    End Property

    Public Property BreastfeedingWoman As String
        Get
            Return m_BreastfeedingWoman
        End Get
        Set
            If Not Object.Equals(m_BreastfeedingWoman, Value) Then
                m_BreastfeedingWoman = Value
                SetPageDirty(True)
                RaisePropertyChanged("BreastfeedingWoman")
            End If
        End Set
    End Property

    Public Property NonBreastfeedingWoman As String
        Get
            Return m_NonBreastfeedingWoman
        End Get
        Set
            If Not Object.Equals(m_NonBreastfeedingWoman, Value) Then
                m_NonBreastfeedingWoman = Value
                SetPageDirty(True)
                RaisePropertyChanged("NonBreastfeedingWoman")
            End If
        End Set
    End Property

    Public Property Infant As String
        Get
            Return m_Infant
        End Get
        Set
            If Not Object.Equals(m_Infant, Value) Then
                m_Infant = Value
                SetPageDirty(True)
                RaisePropertyChanged("Infant")
            End If
        End Set
    End Property

    Public Property Child As String
        Get
            Return m_Child
        End Get
        Set
            If Not Object.Equals(m_Child, Value) Then
                m_Child = Value
                SetPageDirty(True)
                RaisePropertyChanged("Child")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept as free text with no address format check. A value differing only in surrounding spaces
    ''' is treated as a new value.
    ''' </summary>
    Public Property SMTPIPaddress As String
        Get
            Return m_SMTPIPaddress
        End Get
        Set
            If Not Object.Equals(m_SMTPIPaddress, Value) Then
                m_SMTPIPaddress = Value
                SetPageDirty(True)
                RaisePropertyChanged("SMTPIPaddress")
            End If
        End Set
    End Property
    ''' <summary>
    ''' No range check is applied. Any Integer, including 0 or a negative number, is stored and
    ''' marks the page dirty.
    ''' </summary>
    Public Property PortNumber As Integer
        Get
            Return m_PortNumber
        End Get
        Set
            If Not Object.Equals(m_PortNumber, Value) Then
                m_PortNumber = Value
                SetPageDirty(True)
                RaisePropertyChanged("PortNumber")
            End If
        End Set
    End Property
    Public Property WebProxyAddress As String
        Get
            Return m_WebProxyAddress
        End Get
        Set
            If Not Object.Equals(m_WebProxyAddress, Value) Then
                m_WebProxyAddress = Value
                SetPageDirty(True)
                RaisePropertyChanged("WebProxyAddress")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so a blank field can be held as Nothing rather than 0. Setting Nothing when the
    ''' value is already Nothing is skipped by the Object.Equals guard.
    ''' </summary>
    Public Property WebProxyPortNumber As Integer?
        Get
            Return m_WebProxyPortNumber
        End Get
        Set
            If Not Object.Equals(m_WebProxyPortNumber, value) Then
                m_WebProxyPortNumber = Value
                SetPageDirty(True)
                RaisePropertyChanged("WebProxyPortNumber")
            End If
        End Set
    End Property


    Public Property ImmunizationIntegrated As Boolean
        Get
            Return m_ImmunizationIntegrated
        End Get
        Set
            If Not Object.Equals(m_ImmunizationIntegrated, Value) Then
                m_ImmunizationIntegrated = Value
                SetPageDirty(True)
                RaisePropertyChanged("ImmunizationIntegrated")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The day thresholds are nullable Integers with no range checks here. Nothing is kept distinct
    ''' from 0, and negative values are accepted as is.
    ''' </summary>
    Public Property VendorReauthorizeDaysThreshold As Integer?
        Get
            Return m_VendorReauthorizeDaysThreshold
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_VendorReauthorizeDaysThreshold, value) Then
                m_VendorReauthorizeDaysThreshold = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorReauthorizeDaysThreshold")
            End If
        End Set
    End Property
    Public Property VendorDisqualificationDaysEndingThreshold As Integer?
        Get
            Return m_VendorDisqualificationDaysEndingThreshold
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_VendorDisqualificationDaysEndingThreshold, value) Then
                m_VendorDisqualificationDaysEndingThreshold = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorDisqualificationDaysEndingThreshold")
            End If
        End Set
    End Property
    ''' <summary>
    ''' When the new value equals the stored one, Object.Equals returns True and the setter does
    ''' nothing.
    ''' </summary>
    Public Property RestrictVendorManagementToLocalAgencies As Boolean
        Get
            Return m_RestrictVendorManagementToLocalAgencies
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_RestrictVendorManagementToLocalAgencies, value) Then
                m_RestrictVendorManagementToLocalAgencies = value
                SetPageDirty(True)
                RaisePropertyChanged("RestrictVendorManagementToLocalAgencies")
            End If
        End Set
    End Property

    ''' <summary>
    ''' These prefixed FM option properties each have their own backing field and setter. Nothing
    ''' here links one to another.
    ''' </summary>
    Public Property chkUtilizeFM As Boolean
        Get
            Return m_chkUtilizeFM
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_chkUtilizeFM, value) Then
                m_chkUtilizeFM = value
                SetPageDirty(True)
                RaisePropertyChanged("chkUtilizeFM")
            End If
        End Set
    End Property

    Public Property chkFMType_Farmer As Boolean
        Get
            Return m_chkFMType_Farmer
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_chkFMType_Farmer, value) Then
                m_chkFMType_Farmer = value
                SetPageDirty(True)
                RaisePropertyChanged("chkFMType_Farmer")
            End If
        End Set
    End Property

    Public Property chkFMType_Market As Boolean
        Get
            Return m_chkFMType_Market
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_chkFMType_Market, value) Then
                m_chkFMType_Market = value
                SetPageDirty(True)
                RaisePropertyChanged("chkFMType_Market")
            End If
        End Set
    End Property

    Public Property chkFMType_RoadsideStand As Boolean
        Get
            Return m_chkFMType_RoadsideStand
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_chkFMType_RoadsideStand, value) Then
                m_chkFMType_RoadsideStand = value
                SetPageDirty(True)
                RaisePropertyChanged("chkFMType_RoadsideStand")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting this to True does not clear rbFMEndDateTypeSelection_EndDate, and the reverse is
    ''' also true. Nothing in this code keeps the two end-date selections mutually exclusive.
    ''' </summary>
    Public Property rbFMEndDateTypeSelection_YearInterval As Boolean
        Get
            Return m_rbFMEndDateTypeSelection_YearInterval
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_rbFMEndDateTypeSelection_YearInterval, value) Then
                m_rbFMEndDateTypeSelection_YearInterval = value
                SetPageDirty(True)
                RaisePropertyChanged("rbFMEndDateTypeSelection_YearInterval")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so an empty interval stays Nothing instead of being coerced to 0. No lower or
    ''' upper bound is enforced.
    ''' </summary>
    Public Property txtFMExpirationyearInterval As Integer?
        Get
            Return m_txtFMExpirationyearInterval
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_txtFMExpirationyearInterval, value) Then
                m_txtFMExpirationyearInterval = value
                SetPageDirty(True)
                RaisePropertyChanged("txtFMExpirationyearInterval")
            End If
        End Set
    End Property

    Public Property rbFMEndDateTypeSelection_EndDate As Boolean
        Get
            Return m_rbFMEndDateTypeSelection_EndDate
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_rbFMEndDateTypeSelection_EndDate, value) Then
                m_rbFMEndDateTypeSelection_EndDate = value
                SetPageDirty(True)
                RaisePropertyChanged("rbFMEndDateTypeSelection_EndDate")
            End If
        End Set
    End Property

    Public Property dpFMContractEndDate As Date?
        Get
            Return m_dpFMContractEndDate
        End Get
        Set(ByVal value As Date?)
            If Not Object.Equals(m_dpFMContractEndDate, value) Then
                m_dpFMContractEndDate = value
                SetPageDirty(True)
                RaisePropertyChanged("dpFMContractEndDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with the end-date pair, the Booklets and Checks issuance properties are stored
    ''' separately, and setting one leaves the other unchanged.
    ''' </summary>
    Public Property rbFMIssuanceMethod_Booklets As Boolean
        Get
            Return m_rbFMIssuanceMethod_Booklets
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_rbFMIssuanceMethod_Booklets, value) Then
                m_rbFMIssuanceMethod_Booklets = value
                SetPageDirty(True)
                RaisePropertyChanged("rbFMIssuanceMethod_Booklets")
            End If
        End Set
    End Property

    Public Property rbFMIssuanceMethod_Checks As Boolean
        Get
            Return m_rbFMIssuanceMethod_Checks
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_rbFMIssuanceMethod_Checks, value) Then
                m_rbFMIssuanceMethod_Checks = value
                SetPageDirty(True)
                RaisePropertyChanged("rbFMIssuanceMethod_Checks")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Account and routing numbers are held as strings, so leading zeros survive. No length or
    ''' digit check is done here.
    ''' </summary>
    Public Property FMCheckAccountNumber As String
        Get
            Return m_FMCheckAccountNumber
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_FMCheckAccountNumber, value) Then
                m_FMCheckAccountNumber = value
                SetPageDirty(True)
                RaisePropertyChanged("FMCheckAccountNumber")
            End If
        End Set
    End Property

    Public Property FMCheckRoutingNumber As String
        Get
            Return m_FMCheckRoutingNumber
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_FMCheckRoutingNumber, value) Then
                m_FMCheckRoutingNumber = value
                SetPageDirty(True)
                RaisePropertyChanged("FMCheckRoutingNumber")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable with no bounds. A cleared field becomes Nothing and is compared as such by the
    ''' guard.
    ''' </summary>
    Public Property FMExpiresafterDays As Integer?
        Get
            Return m_FMExpiresafterDays
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_FMExpiresafterDays, value) Then
                m_FMExpiresafterDays = value
                SetPageDirty(True)
                RaisePropertyChanged("FMExpiresafterDays")
            End If
        End Set
    End Property

    Public Property PriceSurveyResubmissionMonths As Integer?
        Get
            Return m_PriceSurveyResubmissionMonths
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_PriceSurveyResubmissionMonths, value) Then
                m_PriceSurveyResubmissionMonths = value
                SetPageDirty(True)
                RaisePropertyChanged("PriceSurveyResubmissionMonths")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns Nothing for null, empty or whitespace-only text. For example, a stored "
    ''' " reads back as Nothing, which the existing note says the view then shows as an empty
    ''' string.
    ''' </summary>
    Public Property BatchProcessFailureRecipient As String
        Get
            Return If(String.IsNullOrWhiteSpace(m_BatchProcessFailureRecipient), Nothing, m_BatchProcessFailureRecipient) '//UI Converts Nothing To ""
        End Get
        Set(ByVal value As String)
            ' Unlike most setters here, this one has no equality guard. Every assignment, even of
            ' an identical value, marks the page dirty and raises PropertyChanged.
            m_BatchProcessFailureRecipient = value
            SetPageDirty(True)
            RaisePropertyChanged("BatchProcessFailureRecipient")
        End Set
    End Property

#Region " "
    ''' <summary>
    ''' Nullable month count with no range check. Nothing and 0 are distinct stored values.
    ''' </summary>
    Public Property ComplianceBuyRedeemedSearchMonths As Integer?
        Get
            Return m_ComplianceBuyRedeemedSearchMonths
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_ComplianceBuyRedeemedSearchMonths, value) Then
                m_ComplianceBuyRedeemedSearchMonths = value
                SetPageDirty(True)
                RaisePropertyChanged("ComplianceBuyRedeemedSearchMonths")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The label and tooltip properties have no backing field. They read StringTable on each
    ''' access, never dirty the page and never raise PropertyChanged.
    ''' </summary>
    Public ReadOnly Property ComplianceBuyRedeemedSearchMonthsLabel As String
        Get
            Return StringTable.Labels.ComplianceBuyRedeemedSearchMonthsLabel
        End Get
    End Property
    Public ReadOnly Property ComplianceBuyRedeemedSearchMonthsToolTip As String
        Get
            Return StringTable.Labels.ComplianceBuyRedeemedSearchMonthsToolTip
        End Get
    End Property

    Public ReadOnly Property PurgeSettingsLabel As String
        Get
            Return StringTable.Labels.PurgeSettingsLabel
        End Get
    End Property

    ''' <summary>
    ''' The enable flag and MasterCalendarSlotPurgeDays are stored independently. Turning the purge
    ''' off does not clear the day count, and setting days does not enable the purge.
    ''' </summary>
    Public Property IsMasterCalendarSlotPurgeEnabled As Boolean
        Get
            Return m_IsMasterCalendarSlotPurgeEnabled
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_IsMasterCalendarSlotPurgeEnabled, value) Then
                m_IsMasterCalendarSlotPurgeEnabled = value
                SetPageDirty(True)
                RaisePropertyChanged("IsMasterCalendarSlotPurgeEnabled")
            End If
        End Set
    End Property
    Public ReadOnly Property IsMasterCalendarSlotPurgeEnabledLabel As String
        Get
            Return StringTable.Labels.IsMasterCalendarSlotPurgeEnabledLabel
        End Get
    End Property
    Public ReadOnly Property IsMasterCalendarSlotPurgeEnabledToolTip As String
        Get
            Return StringTable.Labels.IsMasterCalendarSlotPurgeEnabledToolTip
        End Get
    End Property

    ''' <summary>
    ''' Nullable, so the day count can be left empty while the purge flag is on. No check here ties
    ''' the two together.
    ''' </summary>
    Public Property MasterCalendarSlotPurgeDays As Integer?
        Get
            Return m_MasterCalendarSlotPurgeDays
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_MasterCalendarSlotPurgeDays, value) Then
                m_MasterCalendarSlotPurgeDays = value
                SetPageDirty(True)
                RaisePropertyChanged("MasterCalendarSlotPurgeDays")
            End If
        End Set
    End Property
    Public ReadOnly Property MasterCalendarTimeSlotPurgeDaysLabel As String
        Get
            Return StringTable.Labels.MasterCalendarTimeSlotPurgeDaysLabel
        End Get
    End Property
    Public ReadOnly Property MasterCalendarTimeSlotPurgeDaysToolTip As String
        Get
            Return StringTable.Labels.MasterCalendarTimeSlotPurgeDaysToolTip
        End Get
    End Property

    ''' <summary>
    ''' Besides the usual dirty marking and notification, a real change triggers validation of the
    ''' application-submitted message property.
    ''' </summary>
    Public Property VendorPortalPriceSurveyDisabled As Boolean
        Get
            Return m_VendorPortalPriceSurveyDisabled
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_VendorPortalPriceSurveyDisabled, value) Then
                m_VendorPortalPriceSurveyDisabled = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorPortalPriceSurveyDisabled")
                ' Validation runs after the flag is stored, so any rule that reads this flag while
                ' checking VendorPortalApplicationSubmittedMessage sees the new value.
                Validate("VendorPortalApplicationSubmittedMessage")
            End If
        End Set
    End Property
    Public ReadOnly Property VendorPortalPriceSurveyDisabledLabel As String
        Get
            Return StringTable.Labels.VendorPortalPriceSurveyDisabledLabel
        End Get
    End Property
    Public ReadOnly Property VendorPortalPriceSurveyDisabledTooltip As String
        Get
            Return StringTable.Labels.VendorPortalPriceSurveyDisabledToolTip
        End Get
    End Property

    ''' <summary>
    ''' On a real change this setter marks the page dirty and calls Validate, and it does not call
    ''' RaisePropertyChanged.
    ''' </summary>
    Public Property VendorPortalApplicationSubmittedMessage As String
        Get
            Return m_VendorPortalApplicationSubmittedMessage
        End Get
        Set(value As String)
            If Not Object.Equals(m_VendorPortalApplicationSubmittedMessage, value) Then
                m_VendorPortalApplicationSubmittedMessage = value
                SetPageDirty(True)
                ' Validation runs after the new text is stored, so the check works on the updated
                ' message rather than the previous one.
                Validate("VendorPortalApplicationSubmittedMessage")
            End If
        End Set
    End Property
    Public ReadOnly Property VendorPortalApplicationSubmittedMessageLabel As String
        Get
            Return StringTable.Labels.VendorPortalApplicationSubmittedMessageLabel
        End Get
    End Property
    Public ReadOnly Property VendorPortalApplicationSubmittedMessageTooltip As String
        Get
            Return StringTable.Labels.VendorPortalApplicationSubmittedMessageToolTip
        End Get
    End Property
    ''' <summary>
    ''' Supplies the error text tied to this message property. It is read from StringTable on each
    ''' access, the same way the labels are.
    ''' </summary>
    Public ReadOnly Property VendorPortalApplicationSubmittedMessageRequired As String
        Get
            Return StringTable.ConfigurationSettings.ErrorMessages.VendorPortalApplicationSubmittedMessageRequired
        End Get
    End Property

#End Region

    'DE845 Monitoring Visits - Add Module Setting for Days to Reopen
    Public Property NumberOfDaysToReopenAMonitoringVisit As Integer
        Get
            Return m_NumberOfDaysToReopenAMonitoringVisit
        End Get
        Set(ByVal value As Integer)
            ' This setter has no equality guard. Assigning the current value again still marks the
            ' page dirty and raises PropertyChanged, unlike the inventory survey setting below.
            m_NumberOfDaysToReopenAMonitoringVisit = value
            SetPageDirty(True)
            RaisePropertyChanged("NumberOfDaysToReopenAMonitoringVisit")
        End Set
    End Property

    'DE845 Monitoring Visits - Add Module Setting for Days to Reopen
    Public Property NumberOfDaysToReopenAnInventorySurvey As Integer
        Get
            Return m_NumberOfDaysToReopenAnInventorySurvey
        End Get
        Set(ByVal value As Integer)
            ' Guarded with Object.Equals, so reassigning the same day count is ignored.
            If Not Object.Equals(m_NumberOfDaysToReopenAnInventorySurvey, value) Then
                m_NumberOfDaysToReopenAnInventorySurvey = value
                SetPageDirty(True)
                RaisePropertyChanged("NumberOfDaysToReopenAnInventorySurvey")
            End If
        End Set
    End Property

#Region "EBT Time Offset and Maximum ACH Amount"
    ''' <summary>
    ''' A nullable Integer with no range check. Nothing means no offset is set, which is distinct
    ''' from an offset of 0.
    ''' </summary>
    Public Property EBTDateTimeOffset As Integer?
        Get
            Return m_EBTDateTimeOffset
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_EBTDateTimeOffset, value) Then
                m_EBTDateTimeOffset = value
                SetPageDirty(True)
                RaisePropertyChanged("EBTDateTimeOffset")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Boxed Decimal values are compared by numeric value. Entering 100.00 when 100 is stored
    ''' counts as unchanged and does not dirty the page.
    ''' </summary>
    Public Property EBTMaximumACHAmount As Decimal?
        Get
            Return m_EBTMaximumACHAmount
        End Get
        Set(value As Decimal?)
            If Not Object.Equals(m_EBTMaximumACHAmount, value) Then
                m_EBTMaximumACHAmount = value
                SetPageDirty(True)
                RaisePropertyChanged("EBTMaximumACHAmount")
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The telehealth timing values are non-nullable Integers with no range check. A cleared input
    ''' cannot be held as Nothing here, and 0 or negative values are accepted.
    ''' </summary>
    Public Property NoOfMinutesBeforeApptToActivateVideoLink As Integer
        Get
            Return m_NoOfMinutesBeforeApptToActivateVideoLink
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_NoOfMinutesBeforeApptToActivateVideoLink, value) Then
                m_NoOfMinutesBeforeApptToActivateVideoLink = value
                SetPageDirty(True)
                RaisePropertyChanged("NoOfMinutesBeforeApptToActivateVideoLink")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored separately from the document-removal day count. Changing one does not change the
    ''' other.
    ''' </summary>
    Public Property NoOfDaysAfterApptToRemoveTelehealthData As Integer
        Get
            Return m_NoOfDaysAfterApptToRemoveTelehealthData
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_NoOfDaysAfterApptToRemoveTelehealthData, value) Then
                m_NoOfDaysAfterApptToRemoveTelehealthData = value
                SetPageDirty(True)
                RaisePropertyChanged("NoOfDaysAfterApptToRemoveTelehealthData")
            End If
        End Set
    End Property
    Public Property NoOfDaysAfterApptToRemoveTelehealthDocuments As Integer
        Get
            Return m_NoOfDaysAfterApptToRemoveTelehealthDocuments
        End Get
        Set(value As Integer)
            ' This compares through the property getter rather than the field. The getter returns
            ' m_NoOfDaysAfterApptToRemoveTelehealthDocuments directly, so the result is the same.
            If Not Object.Equals(NoOfDaysAfterApptToRemoveTelehealthDocuments, value) Then
                m_NoOfDaysAfterApptToRemoveTelehealthDocuments = value
                SetPageDirty(True)
                RaisePropertyChanged("NoOfDaysAfterApptToRemoveTelehealthDocuments")
            End If
        End Set
    End Property

#End Region  'Properties

#Region "New"

    'MODEL: Create and initialize objects here. (New constructors are a good place to do this.)
    Public Sub New()
        ' The message box view model is created before LoadData runs, so it is already in place
        ' for anything the load triggers.
        Me.MessageBoxVM = New MessageBoxVM

        ' Error-change listening is turned on before data is loaded, so validation errors raised
        ' during loading are already tracked.
        ListenforErrorChanges = True
        ' Field initializers have already run at this point. LoadData therefore starts from the
        ' defaults above, such as the empty calendar lists and the advance-days value of 3.
        LoadData()
        ' The help link is assigned after loading completes, and it is the last step of
        ' construction.
        HelpLink = Help.Manage_System_Settings 'DE9550 only changed help link for StateAgencyName.
    End Sub

#End Region  'New

End Class
