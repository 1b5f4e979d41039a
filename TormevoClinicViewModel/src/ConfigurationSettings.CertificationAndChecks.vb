' Exposes the editable configuration values of the ConfigurationSettings view model as bindable
' properties, each backed by an m_ field. Most setters follow one pattern: compare the old and new
' value with Object.Equals, and only on a real change store it, call SetPageDirty(True) and raise
' PropertyChanged under the property's name. A few setters tie properties together.
' PendingPregnancyProof forces RequirePregnancyProof on, FFYSchedule rewrites FFYFormatedSchedule,
' and the check-line and vendor-portal setters call Validate on other property names. The two peer
' group lists load lazily from PeerGroup on first read. DaysOfWeek,
' NewApplicantPriceAcceptanceMethods and IssuanceFrequencies hold only what a caller assigns to
' them.
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Logging
Imports Microsoft.Practices.Composite.Presentation.Regions
Imports System.ComponentModel.DataAnnotations
Imports Tormevo.Model
Imports Tormevo.ApplicationTypes
Imports Tormevo.Framework.ViewModel.ViewModelWithWorkspacesBase
Imports Tormevo.Framework.ViewModel.DataAnnotations

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

#Region " Public Properties "

    ''' <summary>
    ''' Object.Equals boxes both DayOfWeek values and compares them by value, so assigning the day
    ''' already stored neither calls SetPageDirty nor raises a notification.
    ''' </summary>
    Public Property EnvironmentalHealthLabExecutionDay As DayOfWeek
        Get
            Return m_EnvironmentalHealthLabExecutionDay
        End Get
        Set(value As DayOfWeek)
            If Not Object.Equals(m_EnvironmentalHealthLabExecutionDay, value) Then
                m_EnvironmentalHealthLabExecutionDay = value
                SetPageDirty(True)
                RaisePropertyChanged("EnvironmentalHealthLabExecutionDay")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Option list for the execution day. This setter has no equality guard and never calls
    ''' SetPageDirty, so every assignment raises the notification, even if the same list is assigned
    ''' again.
    ''' </summary>
    Public Property DaysOfWeek() As List(Of DayOfWeek)
        Get
            Return m_DaysOfWeek
        End Get
        Set(value As List(Of DayOfWeek))
            m_DaysOfWeek = value
            RaisePropertyChanged("DaysOfWeek")
        End Set
    End Property

    ''' <summary>
    ''' Percentages are held as Decimal with no range check in the setter, so negative values or
    ''' values above 100 are stored as given.
    ''' </summary>
    Public Property FoodStandardPercentage As Decimal
        Get
            Return m_FoodStandardPercentage
        End Get
        Set(value As Decimal)
            ' Decimal equality compares numeric value, not scale. With 12.5 stored, assigning
            ' 12.50 counts as no change, so neither SetPageDirty nor the notification runs.
            If Not Object.Equals(m_FoodStandardPercentage, value) Then
                m_FoodStandardPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("FoodStandardPercentage")
            End If
        End Set
    End Property

    Public Property FoodExceptionPercentage As Decimal
        Get
            Return m_FoodExceptionPercentage
        End Get
        Set(value As Decimal)
            ' Standard and exception percentages are independent: no setter here compares one with
            ' the other, so an exception value below its standard value is accepted.
            If Not Object.Equals(m_FoodExceptionPercentage, value) Then
                m_FoodExceptionPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("FoodExceptionPercentage")
            End If
        End Set
    End Property

    Public Property NSAStandardPercentage As Decimal
        Get
            Return m_NSAStandardPercentage
        End Get
        Set(value As Decimal)
            ' Same guarded pattern and scale-insensitive Decimal comparison as
            ' FoodStandardPercentage.
            If Not Object.Equals(m_NSAStandardPercentage, value) Then
                m_NSAStandardPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("NSAStandardPercentage")
            End If
        End Set
    End Property

    Public Property NSAExceptionPercentage As Decimal
        Get
            Return m_NSAExceptionPercentage
        End Get
        Set(value As Decimal)
            ' Stored on its own; changing NSAStandardPercentage does not adjust this value.
            If Not Object.Equals(m_NSAExceptionPercentage, value) Then
                m_NSAExceptionPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("NSAExceptionPercentage")
            End If
        End Set
    End Property

    Public Property FMAdminStandardPercentage As Decimal
        Get
            Return m_FMAdminStandardPercentage
        End Get
        Set(value As Decimal)
            ' Same guarded pattern as the other percentage settings, with no range enforced.
            If Not Object.Equals(m_FMAdminStandardPercentage, value) Then
                m_FMAdminStandardPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("FMAdminStandardPercentage")
            End If
        End Set
    End Property

    Public Property FMAdminExceptionPercentage As Decimal
        Get
            Return m_FMAdminExceptionPercentage
        End Get
        Set(value As Decimal)
            ' Independent of FMAdminStandardPercentage; each setter touches only its own field.
            If Not Object.Equals(m_FMAdminExceptionPercentage, value) Then
                m_FMAdminExceptionPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("FMAdminExceptionPercentage")
            End If
        End Set
    End Property

    Public Property FMFoodStandardPercentage As Decimal
        Get
            Return m_FMFoodStandardPercentage
        End Get
        Set(value As Decimal)
            ' Same guarded pattern; any Decimal value is kept.
            If Not Object.Equals(m_FMFoodStandardPercentage, value) Then
                m_FMFoodStandardPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("FMFoodStandardPercentage")
            End If
        End Set
    End Property

    Public Property FMFoodExceptionPercentage As Decimal
        Get
            Return m_FMFoodExceptionPercentage
        End Get
        Set(value As Decimal)
            ' Independent of FMFoodStandardPercentage, like the other standard and exception
            ' pairs.
            If Not Object.Equals(m_FMFoodExceptionPercentage, value) Then
                m_FMFoodExceptionPercentage = value
                SetPageDirty(True)
                RaisePropertyChanged("FMFoodExceptionPercentage")
            End If
        End Set
    End Property

    'Adding configuration for NSA2NSA and NSA2MIS
    Public Property NSA2NSA As Decimal
        Get
            Return m_NSA2NSA
        End Get
        Set(value As Decimal)
            ' Decimal like the percentage settings, with the same scale-insensitive comparison; no
            ' range is enforced here.
            If Not Object.Equals(m_NSA2NSA, value) Then
                m_NSA2NSA = value
                SetPageDirty(True)
                RaisePropertyChanged("NSA2NSA")
            End If
        End Set
    End Property

    Public Property NSA2MIS As Decimal
        Get
            Return m_NSA2MIS
        End Get
        Set(value As Decimal)
            ' Stored independently of NSA2NSA; neither setter reads or changes the other.
            If Not Object.Equals(m_NSA2MIS, value) Then
                m_NSA2MIS = value
                SetPageDirty(True)
                RaisePropertyChanged("NSA2MIS")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held as a plain Integer. Nothing ties it to a real calendar day, so 0, 31 or 45 are all
    ''' accepted by this setter.
    ''' </summary>
    Public Property FinancialDayOfMonth As Integer
        Get
            Return m_FinancialDayOfMonth
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_FinancialDayOfMonth, value) Then
                m_FinancialDayOfMonth = value
                SetPageDirty(True)
                RaisePropertyChanged("FinancialDayOfMonth")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is stored, including zero or negative values; the setter checks only whether the
    ''' value changed.
    ''' </summary>
    Public Property ApplicationExpiryDays As Integer
        Get
            Return m_ApplicationExpiryDays
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_ApplicationExpiryDays, value) Then
                m_ApplicationExpiryDays = value
                SetPageDirty(True)
                RaisePropertyChanged("ApplicationExpiryDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean flags use the same guard: assigning the current value does nothing, and toggling it
    ''' calls SetPageDirty and raises the notification.
    ''' </summary>
    Public Property RequiresAnthroWhenNotPresent As Boolean
        Get
            Return m_RequiresAnthroWhenNotPresent
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_RequiresAnthroWhenNotPresent, value) Then
                m_RequiresAnthroWhenNotPresent = value
                SetPageDirty(True)
                RaisePropertyChanged("RequiresAnthroWhenNotPresent")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Turning this off leaves RequiresBioWhenNotPresent unchanged; the two flags are not linked in
    ''' code.
    ''' </summary>
    Public Property RequiresBiochemical As Boolean
        Get
            Return m_RequiresBiochemical
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_RequiresBiochemical, value) Then
                m_RequiresBiochemical = value
                SetPageDirty(True)
                RaisePropertyChanged("RequiresBiochemical")
            End If
        End Set
    End Property

    Public Property RequiresBioWhenNotPresent As Boolean
        Get
            Return m_RequiresBioWhenNotPresent
        End Get
        Set(value As Boolean)
            ' Stored on its own, without reference to RequiresBiochemical.
            If Not Object.Equals(m_RequiresBioWhenNotPresent, value) Then
                m_RequiresBioWhenNotPresent = value
                SetPageDirty(True)
                RaisePropertyChanged("RequiresBioWhenNotPresent")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Boolean property by which the configuration setting will capture whether the pending proofs are enabled. This will be true if pending isues will be supported in the system.
    ''' </summary>        
    Public Property PendingPregnancyProof As Boolean
        Get
            Return m_PendingPregnancyProof
        End Get
        Set(value As Boolean)
            ' The guard means only a real toggle reaches the coupling logic below.
            If Not Object.Equals(m_PendingPregnancyProof, value) Then
                m_PendingPregnancyProof = value
                SetPageDirty(True)
                ' Turning pending on writes the RequirePregnancyProof backing field directly, not
                ' through its setter. That setter's own SetPageDirty and notification therefore do
                ' not run here, which is why one RaisePropertyChanged call below names both
                ' properties. Turning pending off leaves the requirement as it was: after on and
                ' then off, RequirePregnancyProof stays True until it is changed separately.
                If m_PendingPregnancyProof Then
                    m_RequirePregnancyProof = True
                End If

                RaisePropertyChanged("PendingPregnancyProof", "RequirePregnancyProof")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Boolean property by which the configuration setting will capture whether the pending proofs are enabled. This will be true if pending isues will be supported in the system.
    ''' </summary>        
    Public Property PendingIdentityProof As Boolean
        Get
            Return m_PendingIdentityProof
        End Get
        Set(value As Boolean)
            ' Unlike the pregnancy flag, this pending flag has no linked requirement property;
            ' only its own field changes.
            If Not Object.Equals(m_PendingIdentityProof, value) Then
                m_PendingIdentityProof = value
                SetPageDirty(True)
                RaisePropertyChanged("PendingIdentityProof")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Boolean property by which the configuration setting will capture whether the pending proofs are enabled. This will be true if pending isues will be supported in the system.
    ''' </summary>        
    Public Property PendingResidencyProof As Boolean
        Get
            Return m_PendingResidencyProof
        End Get
        Set(value As Boolean)
            ' Same pattern as PendingIdentityProof, with no coupling to another property.
            If Not Object.Equals(m_PendingResidencyProof, value) Then
                m_PendingResidencyProof = value
                SetPageDirty(True)
                RaisePropertyChanged("PendingResidencyProof")
            End If
        End Set
    End Property

    ''' <summary>
    ''' While PendingPregnancyProof is True, this value is pinned to True: assigning False still
    ''' stores True.
    ''' </summary>
    Public Property RequirePregnancyProof As Boolean
        Get
            Return m_RequirePregnancyProof
        End Get
        Set(value As Boolean)
            ' This setter has no equality guard. Every assignment calls SetPageDirty and raises
            ' the notification, even when the stored value ends up the same. With pending on, a
            ' bound control that sends False still receives a notification with True stored, so a
            ' binding that re-reads the value shows True again.
            If m_PendingPregnancyProof Then
                m_RequirePregnancyProof = True
            Else
                m_RequirePregnancyProof = value
            End If

            SetPageDirty(True)
            RaisePropertyChanged("RequirePregnancyProof")
        End Set
    End Property        

    ''' <summary>
    ''' Enable Maintenance UI The FFY Formatterd Schedule.
    ''' </summary>
    Public Property FFYFormatedSchedule As String
        Get
            Return m_FFYFormatedSchedule
        End Get
        Set(value As String)
            ' Can be assigned directly, but FFYSchedule overwrites this text whenever a date after
            ' DateTime.MinValue is set. Whichever of the two setters runs last decides the text.
            If Not Object.Equals(m_FFYFormatedSchedule, value) Then
                m_FFYFormatedSchedule = value
                SetPageDirty(True)
                RaisePropertyChanged("FFYFormatedSchedule")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enable Maintenance UI The Datatime for FFYSchedule.
    ''' </summary>
    Public Property FFYSchedule As DateTime
        Get
            Return m_FFYSchedule
        End Get
        Set(value As DateTime)
            ' A date that equals the stored one changes nothing, including the formatted text.
            If Not Object.Equals(m_FFYSchedule, value) Then
                ' DateTime.MinValue, the default of an unset DateTime, is excluded. Assigning it
                ' clears nothing and keeps the previous formatted text, rather than producing text
                ' for the first day of year 1.
                If value > DateTime.MinValue Then
                    ' Keeps the month name and a two-digit day in the current culture: 5 March of
                    ' any year becomes "March 05" under an English culture. The year is dropped,
                    ' so dates a year apart give the same text. The field is written directly,
                    ' bypassing the FFYFormatedSchedule setter and its equality check, so the
                    ' notification is raised here by hand.
                    m_FFYFormatedSchedule = value.ToString("MMMM dd")
                    RaisePropertyChanged("FFYFormatedSchedule")
                End If
                ' The formatted text is updated and announced before the date field itself is
                ' stored. A handler for FFYFormatedSchedule that reads FFYSchedule at that moment
                ' still sees the old date.
                m_FFYSchedule = value
                SetPageDirty(True)
                RaisePropertyChanged("FFYSchedule")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Boolean property by which the configuration setting will capture whether the Income Proof Verified is enabled. This will be true if Income Proof Verified isues will be supported in the system.
    ''' Ability to capture income proof on Woman, Infant and Child applicants and recipients applications - Change Proof of Income \ Identity to Proof.
    ''' </summary>
    Public Property PendingIncomeProof As Boolean
        Get
            Return m_PendingIncomeProof
        End Get
        Set(value As Boolean)
            ' Plain guarded flag, independent of the other pending proof flags.
            If Not Object.Equals(m_PendingIncomeProof, value) Then
                m_PendingIncomeProof = value
                SetPageDirty(True)
                RaisePropertyChanged("PendingIncomeProof")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Child HC value is True then ''Proof of Child Health Care'' is added as a Program Specific proof on the child risk factor.
    ''' </summary>        
    Public Property IsChildHCRequired As Boolean
        Get
            Return m_IsChildHCRequired
        End Get
        Set(value As Boolean)
            ' Only the flag is stored here; nothing in this setter adds or removes proofs.
            If Not Object.Equals(m_IsChildHCRequired, value) Then
                m_IsChildHCRequired = value
                SetPageDirty(True)
                RaisePropertyChanged("IsChildHCRequired")
            End If
        End Set
    End Property

    Public Property RequiresProofOfMultipleGestation As Boolean
        Get
            Return m_RequiresProofOfMultipleGestation
        End Get
        Set(value As Boolean)
            ' Plain guarded flag with no coupling to other proof settings.
            If Not Object.Equals(m_RequiresProofOfMultipleGestation, value) Then
                m_RequiresProofOfMultipleGestation = value
                SetPageDirty(True)
                RaisePropertyChanged("RequiresProofOfMultipleGestation")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Minimum wait (delay) in days for a peer group assignment; this comes from the property of the same name in configuration database.
    ''' </summary>
    ''' <example>5 (days)</example>
    Public Property ApplyPeerGroupDelay As Integer
        Get
            Return m_ApplyPeerGroupDelay
        End Get
        Set(value As Integer)
            ' Any Integer, including zero or negative, is stored. No comparison with
            ' MinimumPeerGroupDays happens here.
            If Not Object.Equals(m_ApplyPeerGroupDelay, value) Then
                m_ApplyPeerGroupDelay = value
                SetPageDirty(True)
                RaisePropertyChanged("ApplyPeerGroupDelay")
            End If
        End Set
    End Property

    ''' <summary>
    ''' property stores the value from PastWICSaleInMonth
    ''' </summary>
    Public Property PastWICSaleInMonth As Integer
        Get
            Return m_PastWICSaleInMonth
        End Get
        Set(value As Integer)
            ' Any Integer is accepted; the setter checks only for a change.
            If Not Object.Equals(m_PastWICSaleInMonth, value) Then
                m_PastWICSaleInMonth = value
                SetPageDirty(True)
                RaisePropertyChanged("PastWICSaleInMonth")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held as Integer, unlike the Decimal percentages above, so a fractional percentage such as
    ''' 12.5 cannot be stored in this property.
    ''' </summary>
    Public Property PercentUsedforPunitiveAmount As Integer
        Get
            Return m_PercentUsedforPunitiveAmount
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_PercentUsedforPunitiveAmount, value) Then
                m_PercentUsedforPunitiveAmount = value
                SetPageDirty(True)
                RaisePropertyChanged("PercentUsedforPunitiveAmount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Minimum days for a peer group assignment; this comes from the property of the same name in configuration database.
    ''' </summary>
    ''' <example>28 (days)</example>
    Public Property MinimumPeerGroupDays As Integer
        Get
            Return m_MinimumPeerGroupDays
        End Get
        Set(value As Integer)
            ' Stored independently of ApplyPeerGroupDelay; neither setter reads the other.
            If Not Object.Equals(m_MinimumPeerGroupDays, value) Then
                m_MinimumPeerGroupDays = value
                SetPageDirty(True)
                RaisePropertyChanged("MinimumPeerGroupDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' ProrationType and ProrationTypeID are stored separately, and neither setter updates the
    ''' other. Keeping the name and ID consistent is up to the caller.
    ''' </summary>
    Public Property ProrationType As String
        Get
            Return m_ProrationType
        End Get
        Set(value As String)
            If Not Object.Equals(m_ProrationType, value) Then
                m_ProrationType = value
                SetPageDirty(True)
            End If
        End Set
    End Property

    Public Property ProrationTypeID As Integer
        Get
            Return m_ProrationTypeID
        End Get
        Set(value As Integer)
            ' Guarded like the other settings; assigning the same ID does nothing.
            If Not Object.Equals(m_ProrationTypeID, value) Then
                m_ProrationTypeID = value
                SetPageDirty(True)
            End If
        End Set
    End Property

    Public Property DefaultSenderEmailAddress As String
        Get
            Return m_DefaultSenderEmailAddress
        End Get
        Set(value As String)
            ' The string is stored as given, with no format check. Object.Equals compares strings
            ' by content, case-sensitively, so changing only the letter case counts as a change.
            If Not Object.Equals(m_DefaultSenderEmailAddress, value) Then
                m_DefaultSenderEmailAddress = value
                SetPageDirty(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' ContractExpiresInDays configuration became deprecated.
    ''' Consider disabling proxy vendor management in the system
    ''' </summary>
    Public Property ContractExpiresInDays As Integer
        Get
            Return m_ContractExpiresInDays
        End Get
        Set(value As Integer)
            ' Plain guarded Integer; any value, including zero, is stored.
            If Not Object.Equals(m_ContractExpiresInDays, value) Then
                m_ContractExpiresInDays = value
                SetPageDirty(True)
                RaisePropertyChanged("ContractExpiresInDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals defers to the Equals of the lookup type, so what counts as "the same method"
    ''' is decided there.
    ''' </summary>
    Public Property NewApplicantPriceAcceptanceMethod As Lookup.NewApplicantPriceAcceptanceMethod
        Get
            Return m_NewApplicantPriceAcceptanceMethod
        End Get
        Set(value As Lookup.NewApplicantPriceAcceptanceMethod)
            If Not Object.Equals(m_NewApplicantPriceAcceptanceMethod, value) Then
                m_NewApplicantPriceAcceptanceMethod = value
                SetPageDirty(True)
                RaisePropertyChanged("NewApplicantPriceAcceptanceMethod")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Option list for NewApplicantPriceAcceptanceMethod. Like DaysOfWeek, it has no guard and
    ''' never calls SetPageDirty, so every assignment raises the notification.
    ''' </summary>
    Public Property NewApplicantPriceAcceptanceMethods As IList(Of Lookup.NewApplicantPriceAcceptanceMethod)
        Get
            Return m_NewApplicantPriceAcceptanceMethods
        End Get
        Set(value As IList(Of Lookup.NewApplicantPriceAcceptanceMethod))
            m_NewApplicantPriceAcceptanceMethods = value
            RaisePropertyChanged("NewApplicantPriceAcceptanceMethods")
        End Set
    End Property

    Public Property CollectLeadTest As Boolean
        Get
            Return m_CollectLeadTest
        End Get
        Set(value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_CollectLeadTest, value) Then
                m_CollectLeadTest = value
                SetPageDirty(True)
                RaisePropertyChanged("CollectLeadTest")
            End If
        End Set
    End Property

    Public Property AnthropometricCutOffDays As Integer
        Get
            Return m_AnthropometricCutOffDays
        End Get
        Set(value As Integer)
            ' Stored as a bare Integer. No relation to RequiresAnthroWhenNotPresent is enforced
            ' here, and zero or negative values are accepted.
            If Not Object.Equals(m_AnthropometricCutOffDays, value) Then
                m_AnthropometricCutOffDays = value
                SetPageDirty(True)
                RaisePropertyChanged("AnthropometricCutOffDays")
            End If
        End Set
    End Property

    Public Property BioChemicalCutOffDays As Integer
        Get
            Return m_BioChemicalCutOffDays
        End Get
        Set(value As Integer)
            ' Independent of AnthropometricCutOffDays and of RequiresBiochemical; each setter
            ' touches only its own field.
            If Not Object.Equals(m_BioChemicalCutOffDays, value) Then
                m_BioChemicalCutOffDays = value
                SetPageDirty(True)
                RaisePropertyChanged("BioChemicalCutOffDays")
            End If
        End Set
    End Property

    Public Property CheckPrinterName As String
        Get
            Return m_CheckPrinterName
        End Get
        Set(value As String)
            ' String comparison is case-sensitive, so "Printer1" and "printer1" count as different
            ' values and the second assignment calls SetPageDirty.
            If Not Object.Equals(m_CheckPrinterName, value) Then
                m_CheckPrinterName = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckPrinterName")
            End If
        End Set
    End Property

    Public Property CheckPrinterTray As Integer
        Get
            Return m_CheckPrinterTray
        End Get
        Set(value As Integer)
            ' Tray numbers are plain Integers. Nothing checks that this, the farmers market tray
            ' and the cash value tray differ, so they may share a value.
            If Not Object.Equals(m_CheckPrinterTray, value) Then
                m_CheckPrinterTray = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckPrinterTray")
            End If
        End Set
    End Property

    Public Property CheckFarmersMarketPrinterTray As Integer
        Get
            Return m_CheckFarmersMarketPrinterTray
        End Get
        Set(value As Integer)
            ' Same guarded pattern as CheckPrinterTray, with no range check.
            If Not Object.Equals(m_CheckFarmersMarketPrinterTray, value) Then
                m_CheckFarmersMarketPrinterTray = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckFarmersMarketPrinterTray")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Printer tray for cash value printing.
    ''' </summary>
    Public Property CheckCashValueBenefitsPrinterTray As Integer
        Get
            Return m_CheckCashValueBenefitsPrinterTray
        End Get
        Set(value As Integer)
            ' Same guarded pattern; independent of the other two tray settings.
            If Not Object.Equals(m_CheckCashValueBenefitsPrinterTray, value) Then
                m_CheckCashValueBenefitsPrinterTray = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckCashValueBenefitsPrinterTray")
            End If
        End Set
    End Property

    Public Property IsSuggestDefaultFormulaAmount As Boolean
        Get
            Return m_IsSuggestDefaultFormulaAmount
        End Get
        Set(value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_IsSuggestDefaultFormulaAmount, value) Then
                m_IsSuggestDefaultFormulaAmount = value
                SetPageDirty(True)
                RaisePropertyChanged("IsSuggestDefaultFormulaAmount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value which indicates if the issuance cycle is month-based
    ''' </summary>
    ''' <remarks>This value is used to determine if the child prorating of food amount is needed</remarks>
    Public Property IsMonthBasedIssuanceCycle As Boolean
        Get
            Return m_IsMonthBasedIssuanceCycle
        End Get
        Set(value As Boolean)
            ' Stored independently of IssuanceFrequency; no setter here keeps this flag in step
            ' with the chosen frequency.
            If Not Object.Equals(m_IsMonthBasedIssuanceCycle, value) Then
                m_IsMonthBasedIssuanceCycle = value
                SetPageDirty(True)
                RaisePropertyChanged("IsMonthBasedIssuanceCycle")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value which indicates if formula quantity can be issued mid month
    ''' </summary>
    Public Property CanIncreaseFormulaMidMonth As Boolean
        Get
            Return m_CanIncreaseFormulaMidMonth
        End Get
        Set(value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_CanIncreaseFormulaMidMonth, value) Then
                m_CanIncreaseFormulaMidMonth = value
                SetPageDirty(True)
                RaisePropertyChanged("CanIncreaseFormulaMidMonth")
            End If
        End Set
    End Property

    Public Property CheckAccountNumber As Integer
        Get
            Return m_CheckAccountNumber
        End Get
        Set(value As Integer)
            ' An Integer cannot hold leading zeros, so 00123 and 123 are the same value here.
            ' CheckRoutingNumber is a String and keeps its characters as assigned.
            If Not Object.Equals(m_CheckAccountNumber, value) Then
                m_CheckAccountNumber = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckAccountNumber")
            End If
        End Set
    End Property

    Public Property CheckRoutingNumber As String
        Get
            Return m_CheckRoutingNumber
        End Get
        Set(value As String)
            ' Compared by content, case-sensitively; no length or digit check runs in the setter.
            If Not Object.Equals(m_CheckRoutingNumber, value) Then
                m_CheckRoutingNumber = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckRoutingNumber")
            End If
        End Set
    End Property


    Public Property CheckBlockLength As Integer
        Get
            Return m_CheckBlockLength
        End Get
        Set(value As Integer)
            ' Plain guarded Integer; zero and negative values are accepted.
            If Not Object.Equals(m_CheckBlockLength, value) Then
                m_CheckBlockLength = value
                SetPageDirty(True)
                RaisePropertyChanged("CheckBlockLength")
            End If
        End Set
    End Property

    Public Property MaximumNumberofFoodItemsAllowedPerCheck As Integer
        Get
            Return m_MaximumNumberofFoodItemsAllowedPerCheck
        End Get
        Set(value As Integer)
            ' Changing the item limit calls Validate for MaximumNumberOfLinesAllowedPerCheck
            ' rather than for itself. Any validation result on the line limit is therefore
            ' refreshed when the item limit changes, even though the line limit did not change.
            ' NameOf ties that name to the property, so a rename is caught by the compiler. The
            ' string literals used elsewhere in this file are not checked that way.
            If Not Object.Equals(m_MaximumNumberofFoodItemsAllowedPerCheck, value) Then
                m_MaximumNumberofFoodItemsAllowedPerCheck = value
                SetPageDirty(True)
                Validate(NameOf(MaximumNumberOfLinesAllowedPerCheck))
                RaisePropertyChanged("MaximumNumberofFoodItemsAllowedPerCheck")
            End If
        End Set
    End Property

    Public Property MaximumNumberOfLinesAllowedPerCheck As Integer
        Get
            Return m_MaximumNumberOfLinesAllowedPerCheck
        End Get
        Set(value As Integer)
            ' Validation runs after the new value is stored and before the notification, so the
            ' check sees the new line limit.
            If Not Object.Equals(m_MaximumNumberOfLinesAllowedPerCheck, value) Then
                m_MaximumNumberOfLinesAllowedPerCheck = value
                SetPageDirty(True)
                Validate("MaximumNumberOfLinesAllowedPerCheck")
                RaisePropertyChanged("MaximumNumberOfLinesAllowedPerCheck")
            End If
        End Set
    End Property

    Public Property NoOfDaysBeforeRecertificationStarts As Integer
        Get
            Return m_NoOfDaysBeforeRecertificationStarts
        End Get
        Set(value As Integer)
            ' Plain guarded Integer; no minimum or maximum is enforced here.
            If Not Object.Equals(m_NoOfDaysBeforeRecertificationStarts, value) Then
                m_NoOfDaysBeforeRecertificationStarts = value
                SetPageDirty(True)
                RaisePropertyChanged("NoOfDaysBeforeRecertificationStarts")
            End If
        End Set
    End Property

    Public Property BankingProvider As Integer
        Get
            Return m_BankingProvider
        End Get
        Set(value As Integer)
            ' Held as a bare Integer; the setter does not check it against any list of providers.
            If Not Object.Equals(m_BankingProvider, value) Then
                m_BankingProvider = value
                SetPageDirty(True)
                RaisePropertyChanged("BankingProvider")
            End If
        End Set
    End Property

    Public Property VendorSlotUsage As Boolean
        Get
            Return m_VendorSlotUsage
        End Get
        Set(value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_VendorSlotUsage, value) Then
                m_VendorSlotUsage = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorSlotUsage")
            End If
        End Set
    End Property

    Public Property UtilizeAttestation As Boolean
        Get
            Return m_UtilizeAttestation
        End Get
        Set(value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_UtilizeAttestation, value) Then
                m_UtilizeAttestation = value
                SetPageDirty(True)
                RaisePropertyChanged("UtilizeAttestation")
            End If
        End Set
    End Property

    Public Property VendorPortalAppInstructionUploadVendorForms As String
        Get
            Return m_VendorPortalAppInstructionUploadVendorForms
        End Get
        Set(value As String)
            ' After the text is stored and announced, both vendor-portal message properties are
            ' validated. The pair is checked again whenever either the instruction text or the
            ' upload flag changes.
            If Not Object.Equals(m_VendorPortalAppInstructionUploadVendorForms, value) Then
                m_VendorPortalAppInstructionUploadVendorForms = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorPortalAppInstructionUploadVendorForms")
                Validate("VendorPortalApplicationUploadVendorFormsRequired")
                Validate("VendorPortalApplicationUploadInstructionsRequired")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not backed by a field: it returns the same string table message on every read. The
    ''' vendor-portal setters pass its name to Validate.
    ''' </summary>
    Public ReadOnly Property VendorPortalApplicationUploadInstructionsRequired As String
        Get
            ''Refactored error messages.
            Return StringTable.ConfigurationSettings.ErrorMessages.VendorPortalApplicationUploadInstructionsRequired
        End Get
    End Property

    ''' <summary>
    ''' Same as the instructions message: a fixed string table value used as a validation target.
    ''' </summary>
    Public ReadOnly Property VendorPortalApplicationUploadVendorFormsRequired As String
        Get
            ''Refactored error messages.
            Return StringTable.ConfigurationSettings.ErrorMessages.VendorPortalApplicationUploadVendorFormsRequired
        End Get
    End Property

    Public Property VendorPortalAppUploadVendorForms As Boolean
        Get
            Return m_VendorPortalAppUploadVendorForms
        End Get
        Set(value As Boolean)
            ' Runs the same two Validate calls, in the same order, as the instruction text setter.
            ' The two message properties are checked together whichever of the two inputs changes.
            If Not Object.Equals(m_VendorPortalAppUploadVendorForms, value) Then
                m_VendorPortalAppUploadVendorForms = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorPortalAppUploadVendorForms")
                Validate("VendorPortalApplicationUploadVendorFormsRequired")
                Validate("VendorPortalApplicationUploadInstructionsRequired")

            End If
        End Set
    End Property
    Public Property OverPayDaysDue As Integer
        Get
            Return m_OverPayDaysDue
        End Get
        Set(value As Integer)
            ' Plain guarded Integer; zero and negative values are stored as given.
            If Not Object.Equals(m_OverPayDaysDue, value) Then
                m_OverPayDaysDue = value
                SetPageDirty(True)
                RaisePropertyChanged("OverPayDaysDue")
            End If
        End Set
    End Property


    ''' <summary>
    '''     A Boolean property to capture whether the rule enable this configuration setting of the above 50% peer group dedicatd to FM
    '''     rule Above 50% Dedicated Rule
    ''' </summary>        
    Public Property IsDedicatedAbove50PctPeerGroup As Boolean
        Get
            Return m_IsDedicatedAbove50PctPeerGroup
        End Get
        Set(value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_IsDedicatedAbove50PctPeerGroup, value) Then
                m_IsDedicatedAbove50PctPeerGroup = value
                SetPageDirty(True)
                RaisePropertyChanged("IsDedicatedAbove50PctPeerGroup")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Peer Groups (Excluding MAR PeerGroup)
    ''' </summary>        
    Public Property PeerGroups As List(Of PeerGroupFilterItem)
        Get
            ' Lazy load: the first read fetches peer groups excluding MAR from PeerGroup and wraps
            ' each one in a new PeerGroupFilterItem. Assigning Nothing makes the next read fetch
            ' again. An empty list is kept and not reloaded.
            If m_PeerGroups Is Nothing Then m_PeerGroups = PeerGroup.GetPeerGroupsExcludingMAR().ConvertAll(Of PeerGroupFilterItem)(Function(Item) New PeerGroupFilterItem(Item))
            Return m_PeerGroups
        End Get
        Set(value As List(Of PeerGroupFilterItem))
            ' No guard and no SetPageDirty call: replacing this list always raises the
            ' notification.
            m_PeerGroups = value
            RaisePropertyChanged("PeerGroups")
        End Set
    End Property


    ''' <summary>
    ''' Selected peer group
    ''' </summary>                        
    Public Property SelectedPeerGroup As PeerGroupFilterItem
        Get
            Return m_SelectedPeerGroup
        End Get
        Set(value As PeerGroupFilterItem)
            ' The selection is not checked against PeerGroups; any PeerGroupFilterItem, or
            ' Nothing, is stored. Object.Equals defers to PeerGroupFilterItem's Equals to decide
            ' whether anything changed.
            If Not Object.Equals(m_SelectedPeerGroup, value) Then
                m_SelectedPeerGroup = value
                SetPageDirty(True)
                RaisePropertyChanged("SelectedPeerGroup")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Peer Groups (with MAR PeerGroup)
    ''' </summary>        
    Public Property PeerGroupsWithMAR As List(Of PeerGroupFilterItem)
        Get
            ' Same lazy load as PeerGroups, but from GetAllPeerGroups, so MAR is included. Its
            ' wrappers are new instances, separate from those in PeerGroups even for the same
            ' group.
            If m_PeerGroupsWithMAR Is Nothing Then m_PeerGroupsWithMAR = PeerGroup.GetAllPeerGroups().ConvertAll(Of PeerGroupFilterItem)(Function(Item) New PeerGroupFilterItem(Item))
            Return m_PeerGroupsWithMAR
        End Get
        Set(value As List(Of PeerGroupFilterItem))
            ' Unlike PeerGroups, this setter is guarded and calls SetPageDirty. For a List,
            ' Object.Equals compares references, so assigning a new list with identical items
            ' still counts as a change.
            If Not Object.Equals(m_PeerGroupsWithMAR, value) Then
                m_PeerGroupsWithMAR = value
                SetPageDirty(True)
                RaisePropertyChanged("PeerGroupsWithMAR")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selected MAR Peer Group
    ''' </summary>                        
    Public Property SelectedMARPeerGroup As PeerGroupFilterItem
        Get
            Return m_SelectedMARPeerGroup
        End Get
        Set(value As PeerGroupFilterItem)
            ' Not checked against PeerGroupsWithMAR; any item, or Nothing, is stored.
            If Not Object.Equals(m_SelectedMARPeerGroup, value) Then
                m_SelectedMARPeerGroup = value
                SetPageDirty(True)
                RaisePropertyChanged("SelectedMARPeerGroup")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Show Hide price survey Vendor NTE 
    ''' </summary>
    ''' <example>Hide PriceSurvey Vendor NTE</example>
    Public Property IsPriceSurveyNTEVisible As Boolean
        Get
            Return m_IsPriceSurveyNTEVisible
        End Get
        Set(ByVal value As Boolean)
            ' Plain guarded flag.
            If Not Object.Equals(m_IsPriceSurveyNTEVisible, value) Then
                m_IsPriceSurveyNTEVisible = value
                SetPageDirty(True)
                RaisePropertyChanged("IsPriceSurveyNTEVisible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Vendor End Dated 
    ''' </summary>
    Public Property VendorExpirationyearInterval As Integer?
        Get
            Return m_VendorExpirationyearInterval
        End Get
        Set(value As Integer?)
            ' Nullable: Nothing means no interval is stored. Object.Equals treats two Nothing
            ' values as equal and Nothing versus 0 as different, so clearing a stored 0 is a real
            ' change that calls SetPageDirty.
            If Not Object.Equals(m_VendorExpirationyearInterval, value) Then
                m_VendorExpirationyearInterval = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorExpirationyearInterval")
            End If
        End Set
    End Property


#Region " Price Survey Resubmission and Monitoring Visit Periods "

    ''' <summary>
    ''' Maximum numbers of days in future with respect to Vendor Submission Date to support Price Survey Effective Date
    ''' </summary>
    ''' <example>30 (days)</example>
    Public Property PriceSurveyEffectiveDateMaxDaysInFuture As Integer
        Get
            Return m_PriceSurveyEffectiveDateMaxDaysInFuture
        End Get
        Set(value As Integer)
            ' Plain guarded Integer. Zero or negative values are stored, since the setter checks
            ' only for a change.
            If Not Object.Equals(m_PriceSurveyEffectiveDateMaxDaysInFuture, value) Then
                m_PriceSurveyEffectiveDateMaxDaysInFuture = value
                SetPageDirty(True)
                RaisePropertyChanged("PriceSurveyEffectiveDateMaxDaysInFuture")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Number of Minimum Peer group assignment period for Farmers Market visits
    ''' </summary>
    ''' <example>3 (Schedule Period)</example>
    Public Property RoutineMonitoringVisitReviewPeriods As Integer
        Get
            Return m_RoutineMonitoringVisitReviewPeriods
        End Get
        Set(value As Integer)
            ' Stored independently of RoutineMonitoringVisitReviewLength; neither setter reads the
            ' other.
            If Not Object.Equals(m_RoutineMonitoringVisitReviewPeriods, value) Then
                m_RoutineMonitoringVisitReviewPeriods = value
                SetPageDirty(True)
                RaisePropertyChanged("RoutineMonitoringVisitReviewPeriods")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Length of each Peer Group Assignment period to be applied to Farmers Market visits
    ''' </summary>
    ''' <example>6 (Months)</example>
    Public Property RoutineMonitoringVisitReviewLength As Integer
        Get
            Return m_RoutineMonitoringVisitReviewLength
        End Get
        Set(value As Integer)
            ' Plain guarded Integer with no range check.
            If Not Object.Equals(m_RoutineMonitoringVisitReviewLength, value) Then
                m_RoutineMonitoringVisitReviewLength = value
                SetPageDirty(True)
                RaisePropertyChanged("RoutineMonitoringVisitReviewLength")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Minimum number of days following final deletion of a Price Survey which must elapse before a new Price Survey is permitted. Grace period is not taken into account.
    ''' </summary>
    ''' <example>7 (days)</example>
    Public Property MinimumWaitDaysToResubmitPriceSurvey As Integer
        Get
            Return m_MinimumWaitDaysToResubmitPriceSurvey
        End Get
        Set(value As Integer)
            ' Plain guarded Integer; zero is accepted.
            If Not Object.Equals(m_MinimumWaitDaysToResubmitPriceSurvey, value) Then
                m_MinimumWaitDaysToResubmitPriceSurvey = value
                SetPageDirty(True)
                RaisePropertyChanged("MinimumWaitDaysToResubmitPriceSurvey")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maximum number of days following final deletion of a Price Survey which can elapse before we must allow a grace period to re-submit a Price Survey.
    ''' </summary>
    ''' <example>30 (days) - Must be >= MinimumWaitDaysToResubmitPriceSurvey</example>
    Public Property MaximumDaysGracePriceSurveyResubmissionAllowed As Integer
        Get
            Return m_MaximumDaysGracePriceSurveyResubmissionAllowed
        End Get
        Set(value As Integer)
            ' The setter checks only for a change. No comparison with
            ' MinimumWaitDaysToResubmitPriceSurvey happens here, so with a minimum of 7, an
            ' assigned 5 is still stored.
            If Not Object.Equals(m_MaximumDaysGracePriceSurveyResubmissionAllowed, value) Then
                m_MaximumDaysGracePriceSurveyResubmissionAllowed = value
                SetPageDirty(True)
                RaisePropertyChanged("MaximumDaysGracePriceSurveyResubmissionAllowed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Number of times Price Survey resubmissions are acceptable after a Price Survey is deleted.
    ''' </summary>
    ''' <example>15 (times)</example>
    Public Property PriceSurveyResubmissionsAllowed As Integer
        Get
            Return m_PriceSurveyResubmissionsAllowed
        End Get
        Set(value As Integer)
            ' Any Integer is stored, including zero.
            If Not Object.Equals(m_PriceSurveyResubmissionsAllowed, value) Then
                m_PriceSurveyResubmissionsAllowed = value
                SetPageDirty(True)
                RaisePropertyChanged("PriceSurveyResubmissionsAllowed")
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Field Name:	Issuance Frequency
    ''' Type:	  	Drop-Down
    ''' Indicates System Configured with Month-Based Issuance Cycle or Appointment-Based Issuance Cycle.
    ''' </summary>        
    Public Property IssuanceFrequency As Lookup.IssuanceFrequency
        Get
            Return m_IssuanceFrequency
        End Get
        Set(value As Lookup.IssuanceFrequency)
            ' Object.Equals defers to the Equals of the lookup type. Choosing a frequency does not
            ' update IsMonthBasedIssuanceCycle here.
            If Not Object.Equals(m_IssuanceFrequency, value) Then
                m_IssuanceFrequency = value
                SetPageDirty(True)
                RaisePropertyChanged("IssuanceFrequency")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Possible values for <see cref="IssuanceFrequency"/> supported by the system
    ''' </summary>        
    Public Property IssuanceFrequencies As IList(Of Lookup.IssuanceFrequency)
        Get
            Return m_IssuanceFrequencies
        End Get
        Set(value As IList(Of Lookup.IssuanceFrequency))
            ' Unlike the other option lists, this setter is guarded and calls SetPageDirty. For an
            ' IList, Object.Equals compares references unless the concrete type overrides Equals.
            If Not Object.Equals(m_IssuanceFrequencies, value) Then
                m_IssuanceFrequencies = value
                SetPageDirty(True)
                RaisePropertyChanged("IssuanceFrequencies")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates required UPPERCASE for Demographic information on Vendor
    ''' </summary>        
    Public Property RequiredUpperCase As Boolean
        Get
            Return m_RequiredUpperCase
        End Get
        Set(value As Boolean)
            ' Only the flag is stored; this setter converts no text to upper case.
            If Not Object.Equals(m_RequiredUpperCase, value) Then
                m_RequiredUpperCase = value
                SetPageDirty(True)
                RaisePropertyChanged("RequiredUpperCase")
            End If
        End Set
    End Property
#End Region

End Class
