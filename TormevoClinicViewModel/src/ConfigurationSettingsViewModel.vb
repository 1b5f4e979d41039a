' Holds the editable settings of a configuration screen as bindable properties over m_-prefixed
' backing fields, for a view that listens to the base view model's change notifications. Almost
' every setter follows one path. It compares the incoming value with the stored one through
' Object.Equals and stores it only when they differ. It then calls SetPageDirty(True) so the page
' counts as edited, and raises PropertyChanged under the property's own name. Some properties
' differ: one converts between a stored fraction and a shown percentage, two nullable ones run
' Validate, and the EBT switch clears validation on dependent fields.
Imports Tormevo.Model
Imports Tormevo.Service.Proxy
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Tormevo.Framework
Imports System.Data.Entity
Imports System.Windows.Forms

Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

#Region " Main Tab Variables & Properties "

    ''' <summary>
    ''' Shown as a percentage while the backing field keeps a fraction: the getter multiplies by 100
    ''' and the setter divides by 100. A bound value of 125 stores 1.25 and reads back as 125. The
    ''' change test compares the stored fraction with value / 100 rather than the raw input. Because
    ''' Decimal equality is numeric, entering 125.0 after 125 counts as no change.
    ''' </summary>
    Public Property NCCaseloadCalculationHighMultiplier As Decimal
        Get
            Return m_NCCaseloadCalculationHighMultiplier * 100
        End Get
        Set(value As Decimal)
            If Not Object.Equals(Me.m_NCCaseloadCalculationHighMultiplier, value / 100) Then
                Me.m_NCCaseloadCalculationHighMultiplier = (value / 100)
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.NCCaseloadCalculationHighMultiplier))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals boxes both Integers and compares them by value, so re-entering the current
    ''' number neither marks the page dirty nor raises a notification. The same guard protects most
    ''' setters below.
    ''' </summary>
    Public Property FIExpiresafterDays As Integer
        Get
            Return m_FIExpiresafterDays
        End Get
        Set(value As Integer)
            If Not Object.Equals(Me.m_FIExpiresafterDays, value) Then
                Me.m_FIExpiresafterDays = value
                ' The dirty flag is set before listeners are told of the change, so a handler
                ' reacting to the notification already sees the page as edited.
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.FIExpiresafterDays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Day counts like this one are plain Integers; zero or a negative entry is stored as given,
    ''' with no range check in the setter.
    ''' </summary>
    Public Property HighRiskExpirationDays As Integer
        Get
            Return m_HighRiskExpirationDays
        End Get
        Set(value As Integer)
            If Not Object.Equals(Me.m_HighRiskExpirationDays, value) Then
                Me.m_HighRiskExpirationDays = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.HighRiskExpirationDays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning through this or any guarded setter while loading values also marks the page dirty;
    ''' only writing the backing field directly avoids that.
    ''' </summary>
    Public Property NumberOfDaysPriorToFDTS As Integer
        Get
            Return m_NumberOfDaysPriorToFDTS
        End Get
        Set(value As Integer)
            If Not Object.Equals(Me.m_NumberOfDaysPriorToFDTS, value) Then
                Me.m_NumberOfDaysPriorToFDTS = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.NumberOfDaysPriorToFDTS))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts calendar days from TormevoDate.Today to the same day a year later with DateDiff, so
    ''' the text reads 365 or 366 depending on whether a leap day falls in the span. Starting on Feb
    ''' 29, AddYears(1) lands on Feb 28 and gives 365. The text is computed on every read and never
    ''' announced through PropertyChanged, so a bound label keeps the figure from its last read.
    ''' </summary>
    Public ReadOnly Property OneYearInDays As String
        Get
            Return "One year = " & DateDiff(DateInterval.Day, TormevoDate.Today, TormevoDate.Today.AddYears(1)).ToString & " Days"
        End Get
    End Property

    Public ReadOnly Property TwoYearsInDays As String
        Get
            ' Same count over two years: 730 or 731, since any two-year span holds at most one
            ' leap day.
            Return "Two years = " & DateDiff(DateInterval.Day, TormevoDate.Today, TormevoDate.Today.AddYears(2)).ToString & " Days"
        End Get
    End Property

    Public ReadOnly Property ThreeYearsInDays As String
        Get
            ' Three years gives 1095 or 1096 days; leap days are at least four years apart, so a
            ' three-year span can include at most one.
            Return "Three years = " & DateDiff(DateInterval.Day, TormevoDate.Today, TormevoDate.Today.AddYears(3)).ToString & " Days"
        End Get
    End Property

    ''' <summary>
    ''' Nothing clears the dirty flag when a value returns to what was loaded. Toggling a checkbox
    ''' on and back off therefore still leaves the page marked as edited.
    ''' </summary>
    Public Property RequireSourceOfDrinkingWater As Boolean
        Get
            Return m_RequireSourceOfDrinkingWater
        End Get
        Set(value As Boolean)
            If Not Object.Equals(Me.m_RequireSourceOfDrinkingWater, value) Then
                Me.m_RequireSourceOfDrinkingWater = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.RequireSourceOfDrinkingWater))
            End If
        End Set
    End Property

    Public Property RequireVendorConflictOfInterest As Boolean
        Get
            Return m_RequireVendorConflictOfInterest
        End Get
        Set(value As Boolean)
            If Not Object.Equals(Me.m_RequireVendorConflictOfInterest, value) Then
                Me.m_RequireVendorConflictOfInterest = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.RequireVendorConflictOfInterest))
            End If
        End Set
    End Property

    Public Property RequireEmployeeConflictOfInterest As Boolean
        Get
            Return m_RequireEmployeeConflictOfInterest
        End Get
        Set(value As Boolean)
            If Not Object.Equals(Me.m_RequireEmployeeConflictOfInterest, value) Then
                Me.m_RequireEmployeeConflictOfInterest = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.RequireEmployeeConflictOfInterest))
            End If
        End Set
    End Property

    Public Property RequireSourceOfInformationForWIC As Boolean
        Get
            Return m_RequireSourceOfInformationForWIC
        End Get
        Set(value As Boolean)
            If Not Object.Equals(Me.m_RequireSourceOfInformationForWIC, value) Then
                Me.m_RequireSourceOfInformationForWIC = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.RequireSourceOfInformationForWIC))
            End If
        End Set
    End Property

    Public Property AssignHighRisks As Boolean
        Get
            Return m_AssignHighRisks
        End Get
        Set(value As Boolean)
            If Not Object.Equals(Me.m_AssignHighRisks, value) Then
                Me.m_AssignHighRisks = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.AssignHighRisks))
            End If
        End Set
    End Property

    Public Property View2to20GrowthCharts As Boolean
        Get
            Return m_View2to20GrowthCharts
        End Get
        Set(value As Boolean)
            If Not Object.Equals(Me.m_View2to20GrowthCharts, value) Then
                Me.m_View2to20GrowthCharts = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.View2to20GrowthCharts))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, including zero and negatives; unlike the two nullable settings
    ''' further down, this setter calls no Validate.
    ''' </summary>
    Public Property DuplicateAppointmentsRestrictionNumberOfDays As Integer
        Get
            Return m_DuplicateAppointmentsRestrictionNumberOfDays
        End Get
        Set(value As Integer)
            If Not Object.Equals(Me.m_DuplicateAppointmentsRestrictionNumberOfDays, value) Then
                Me.m_DuplicateAppointmentsRestrictionNumberOfDays = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.DuplicateAppointmentsRestrictionNumberOfDays))
            End If
        End Set
    End Property

    Public Property MaxTrainingEventParticipantsPerVendor As Integer
        Get
            Return m_MaxTrainingEventParticipantsPerVendor
        End Get
        Set(value As Integer)
            If Not Object.Equals(Me.m_MaxTrainingEventParticipantsPerVendor, value) Then
                Me.m_MaxTrainingEventParticipantsPerVendor = value
                SetPageDirty(True)
                Me.RaisePropertyChanged(NameOf(Me.MaxTrainingEventParticipantsPerVendor))
            End If
        End Set
    End Property

    ''' <summary>
    ''' NameOf(DetectDoranScales) yields the plain property name at compile time, so renaming the
    ''' property keeps the notification name in step. The omitted Me. qualifier resolves to the same
    ''' members.
    ''' </summary>
    Public Property DetectDoranScales As Boolean
        Get
            Return m_DetectDoranScales
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_DetectDoranScales, value) Then
                m_DetectDoranScales = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(DetectDoranScales))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The scale-detection flags are independent: enabling more than one at a time is accepted,
    ''' because no setter clears another.
    ''' </summary>
    Public Property DetectSecaFlash101 As Boolean
        Get
            Return m_DetectSecaFlash101
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_DetectSecaFlash101, value) Then
                m_DetectSecaFlash101 = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(DetectSecaFlash101))
            End If
        End Set
    End Property

    Public Property DetectHealthOMeter As Boolean
        Get
            Return m_DetectHealthOMeter
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_DetectHealthOMeter, value) Then
                m_DetectHealthOMeter = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(DetectHealthOMeter))
            End If
        End Set
    End Property

    ''' <summary>
    ''' No check ties this offset to NextPossibleAppointmentEndDateOffset, so a start offset larger
    ''' than the end offset is stored as given.
    ''' </summary>
    Public Property NextPossibleAppointmentStartDateOffset As Integer
        Get
            Return m_NextPossibleAppointmentStartDateOffset
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_NextPossibleAppointmentStartDateOffset, value) Then
                m_NextPossibleAppointmentStartDateOffset = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(NextPossibleAppointmentStartDateOffset))
            End If
        End Set
    End Property

    Public Property NextPossibleAppointmentEndDateOffset As Integer
        Get
            Return m_NextPossibleAppointmentEndDateOffset
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_NextPossibleAppointmentEndDateOffset, value) Then
                m_NextPossibleAppointmentEndDateOffset = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(NextPossibleAppointmentEndDateOffset))
            End If
        End Set
    End Property


    Public Property MaximumAppointmentSearchInDays As Integer
        Get
            Return m_MaximumAppointmentSearchInDays
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MaximumAppointmentSearchInDays, value) Then
                m_MaximumAppointmentSearchInDays = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaximumAppointmentSearchInDays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals compares Decimals numerically, so 0.5 and 0.50 count as equal and do not dirty
    ''' the page. The stored value then keeps the scale of the earlier entry.
    ''' </summary>
    Public Property NSAThreshold As Decimal
        Get
            Return m_NSAThreshold
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_NSAThreshold, value) Then
                m_NSAThreshold = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(NSAThreshold))
            End If
        End Set
    End Property

    Public Property FoodBasketAnalysisMinimumDaysRequired As Integer
        Get
            Return m_FoodBasketAnalysisMinimumDaysRequired
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_FoodBasketAnalysisMinimumDaysRequired, value) Then
                m_FoodBasketAnalysisMinimumDaysRequired = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(FoodBasketAnalysisMinimumDaysRequired))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The minimum-days and maximum-days food basket settings are set independently; no setter
    ''' checks that the minimum stays at or below the maximum.
    ''' </summary>
    Public Property FoodBasketAnalysisMaximumDaysToAnalyze As Integer
        Get
            Return m_FoodBasketAnalysisMaximumDaysToAnalyze
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_FoodBasketAnalysisMaximumDaysToAnalyze, value) Then
                m_FoodBasketAnalysisMaximumDaysToAnalyze = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(FoodBasketAnalysisMaximumDaysToAnalyze))
            End If
        End Set
    End Property

    Public Property FoodThreshold As Decimal
        Get
            Return m_FoodThreshold
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_FoodThreshold, value) Then
                m_FoodThreshold = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(FoodThreshold))
            End If
        End Set
    End Property

    Public Property IsIgnoreJun30 As Boolean
        Get
            Return m_IsIgnoreJun30
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_IsIgnoreJun30, value) Then
                m_IsIgnoreJun30 = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(IsIgnoreJun30))
            End If
        End Set
    End Property

    Public Property IsMidmonthInvoice As Boolean
        Get
            Return m_IsMidmonthInvoice
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_IsMidmonthInvoice, value) Then
                m_IsMidmonthInvoice = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(IsMidmonthInvoice))
            End If
        End Set
    End Property

    ''' <summary>
    ''' WeeksGestationPreTermCutoff and WeeksGestationFullTerm are stored independently; neither
    ''' setter compares one with the other.
    ''' </summary>
    Public Property WeeksGestationPreTermCutoff As Integer
        Get
            Return m_WeeksGestationPreTermCutoff
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_WeeksGestationPreTermCutoff, value) Then
                m_WeeksGestationPreTermCutoff = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(WeeksGestationPreTermCutoff))
            End If
        End Set
    End Property

    Public Property WeeksGestationFullTerm As Integer
        Get
            Return m_WeeksGestationFullTerm
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_WeeksGestationFullTerm, value) Then
                m_WeeksGestationFullTerm = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(WeeksGestationFullTerm))
            End If
        End Set
    End Property

    Public Property AlertBloodworkDueDate As Integer
        Get
            Return m_AlertBloodworkDueDate
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_AlertBloodworkDueDate, value) Then
                m_AlertBloodworkDueDate = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(AlertBloodworkDueDate))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Strings compare through String.Equals, which is ordinal and case-sensitive. A change of
    ''' letter case alone counts as a change, and Nothing and an empty string are treated as
    ''' different values.
    ''' </summary>
    Public Property SelectedSigPadType As String
        Get
            Return m_SelectedSigPadType
        End Get
        Set(value As String)
            If Not Object.Equals(m_SelectedSigPadType, value) Then
                m_SelectedSigPadType = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(SelectedSigPadType))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visibility flags are saved like any other setting. Toggling one marks the page dirty and
    ''' notifies under its own name only, without re-announcing any other property.
    ''' </summary>
    Public Property IsSSNVisible As Boolean
        Get
            Return m_IsSSNVisible
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_IsSSNVisible, value) Then
                m_IsSSNVisible = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(IsSSNVisible))
            End If
        End Set
    End Property

    Public Property IsMilitaryStatusVisible As Boolean
        Get
            Return m_IsMilitaryStatusVisible
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_IsMilitaryStatusVisible, value) Then
                m_IsMilitaryStatusVisible = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(IsMilitaryStatusVisible))
            End If
        End Set
    End Property

    Public Property AllowBreastPumpIssuanceForPregnantWomen As Boolean
        Get
            Return m_AllowBreastPumpIssuanceForPregnantWomen
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_AllowBreastPumpIssuanceForPregnantWomen, value) Then
                m_AllowBreastPumpIssuanceForPregnantWomen = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(AllowBreastPumpIssuanceForPregnantWomen))
            End If
        End Set
    End Property

    Public Property AllowPeerCounselingPregnantWomen As Boolean
        Get
            Return m_AllowPeerCounselingPregnantWomen
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_AllowPeerCounselingPregnantWomen, value) Then
                m_AllowPeerCounselingPregnantWomen = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(AllowPeerCounselingPregnantWomen))
            End If
        End Set
    End Property

    Public Property MedicalDocumentationDurationInMonths As Integer
        Get
            Return m_MedicalDocumentationDurationInMonths
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MedicalDocumentationDurationInMonths, value) Then
                m_MedicalDocumentationDurationInMonths = value
                SetPageDirty(True)
            End If
        End Set
    End Property

    Public Property MaxMedicalDocumentationDurationInMonths As Integer
        Get
            Return m_MaxMedicalDocumentationDurationInMonths
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MaxMedicalDocumentationDurationInMonths, value) Then
                m_MaxMedicalDocumentationDurationInMonths = value
                SetPageDirty(True)
            End If
        End Set
    End Property


    Public Property CanIssueFromFormulaWarehouse As Boolean
        Get
            Return m_CanIssueFromFormulaWarehouse
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_CanIssueFromFormulaWarehouse, value) Then
                m_CanIssueFromFormulaWarehouse = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(CanIssueFromFormulaWarehouse))
            End If
        End Set
    End Property

    Public Property MinAgeInMonthsForIFVtoCVVInfantSubstitution As Integer
        Get
            Return m_MinAgeInMonthsForIFVtoCVVInfantSubstitution
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MinAgeInMonthsForIFVtoCVVInfantSubstitution, value) Then
                m_MinAgeInMonthsForIFVtoCVVInfantSubstitution = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MinAgeInMonthsForIFVtoCVVInfantSubstitution))
            End If
        End Set
    End Property

    Public Property IFVtoCVVInfantSubstitutionValue As Decimal
        Get
            Return m_IFVtoCVVInfantSubstitutionValue
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_IFVtoCVVInfantSubstitutionValue, value) Then
                m_IFVtoCVVInfantSubstitutionValue = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(IFVtoCVVInfantSubstitutionValue))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The four milk-substitution limits are separate Decimal fields; none of the setters
    ''' cross-checks them against each other.
    ''' </summary>
    Public Property MaxMilkSubstitutionC1 As Decimal
        Get
            Return m_MaxMilkSubstitutionC1
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_MaxMilkSubstitutionC1, value) Then
                m_MaxMilkSubstitutionC1 = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaxMilkSubstitutionC1))
            End If
        End Set
    End Property

    Public Property MaxMilkSubstitutionC25 As Decimal
        Get
            Return m_MaxMilkSubstitutionC25
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_MaxMilkSubstitutionC25, value) Then
                m_MaxMilkSubstitutionC25 = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaxMilkSubstitutionC25))
            End If
        End Set
    End Property

    Public Property MaxMilkSubstitutionWomen As Decimal
        Get
            Return m_MaxMilkSubstitutionWomen
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_MaxMilkSubstitutionWomen, value) Then
                m_MaxMilkSubstitutionWomen = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaxMilkSubstitutionWomen))
            End If
        End Set
    End Property

    Public Property MaxMilkSubstitutionFP7 As Decimal
        Get
            Return m_MaxMilkSubstitutionFP7
        End Get
        Set(value As Decimal)
            If Not Object.Equals(m_MaxMilkSubstitutionFP7, value) Then
                m_MaxMilkSubstitutionFP7 = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaxMilkSubstitutionFP7))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable so that an empty entry can be held as Nothing. Object.Equals treats two Nothing
    ''' values as equal and Nothing as unequal to any number, so clearing the field marks the page
    ''' dirty once, and clearing it again does nothing.
    ''' </summary>
    Public Property PlaceCAPOrderInAdvanceDays As Integer?
        Get
            Return m_PlaceCAPOrderInAdvanceDays
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_PlaceCAPOrderInAdvanceDays, value) Then
                m_PlaceCAPOrderInAdvanceDays = value
                SetPageDirty(True)
                ' Validate runs before the notification, so when the view re-reads the property
                ' its validation state already reflects the new value, including Nothing.
                Validate(NameOf(PlaceCAPOrderInAdvanceDays))
                RaisePropertyChanged(NameOf(PlaceCAPOrderInAdvanceDays))
            End If
        End Set
    End Property

    Public Property DaysInAdvance As Integer
        Get
            Return m_DaysInAdvance
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_DaysInAdvance, value) Then
                m_DaysInAdvance = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(DaysInAdvance))
            End If
        End Set
    End Property

    Public Property EmailDaysInAdvance As Integer
        Get
            Return m_EmailDaysInAdvance
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_EmailDaysInAdvance, value) Then
                m_EmailDaysInAdvance = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(EmailDaysInAdvance))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held as text rather than as an Integer like EmailDaysInAdvance. No numeric conversion
    ''' happens here, and any string, including a blank one, is stored as entered.
    ''' </summary>
    Public Property SMSDaysInAdvance As String
        Get
            Return m_SMSDaysInAdvance
        End Get
        Set(value As String)
            If Not Object.Equals(m_SMSDaysInAdvance, value) Then
                m_SMSDaysInAdvance = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(SMSDaysInAdvance))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as entered; this setter does no format check on the address.
    ''' </summary>
    Public Property EMailFromAddress As String
        Get
            Return m_EMailFromAddress
        End Get
        Set(value As String)
            If Not Object.Equals(m_EMailFromAddress, value) Then
                m_EMailFromAddress = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(EMailFromAddress))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The certification and education file-name settings are plain strings, stored without any
    ''' path or existence check in their setters.
    ''' </summary>
    Public Property InitialCertificationFileName As String
        Get
            Return m_InitialCertificationFileName
        End Get
        Set(value As String)
            If Not Object.Equals(m_InitialCertificationFileName, value) Then
                m_InitialCertificationFileName = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(InitialCertificationFileName))
            End If
        End Set
    End Property

    Public Property NutritionEducationFileName As String
        Get
            Return m_NutritionEducationFileName
        End Get
        Set(value As String)
            If Not Object.Equals(m_NutritionEducationFileName, value) Then
                m_NutritionEducationFileName = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(NutritionEducationFileName))
            End If
        End Set
    End Property


    Public Property MissedInitialCertificationFileName As String
        Get
            Return m_MissedInitialCertificationFileName
        End Get
        Set(value As String)
            If Not Object.Equals(m_MissedInitialCertificationFileName, value) Then
                m_MissedInitialCertificationFileName = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MissedInitialCertificationFileName))
            End If
        End Set
    End Property

    Public Property MissedNutritionEducationFileName As String
        Get
            Return m_MissedNutritionEducationFileName
        End Get
        Set(value As String)
            If Not Object.Equals(m_MissedNutritionEducationFileName, value) Then
                m_MissedNutritionEducationFileName = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MissedNutritionEducationFileName))
            End If
        End Set
    End Property

    Public Property StateFileName As String
        Get
            Return m_StateFileName
        End Get
        Set(value As String)
            If Not Object.Equals(m_StateFileName, value) Then
                m_StateFileName = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(StateFileName))
            End If
        End Set
    End Property

    Public Property ResultsFileName As String
        Get
            Return m_ResultsFileName
        End Get
        Set(value As String)
            If Not Object.Equals(m_ResultsFileName, value) Then
                m_ResultsFileName = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(ResultsFileName))
            End If
        End Set
    End Property

    Public Property RequireApprovalForUserRoleAssignmentProcess As Boolean
        Get
            Return m_RequireApprovalForUserRoleAssignmentProcess
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_RequireApprovalForUserRoleAssignmentProcess, value) Then
                m_RequireApprovalForUserRoleAssignmentProcess = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(RequireApprovalForUserRoleAssignmentProcess))
            End If
        End Set
    End Property

    Public Property AutomatedWICStaffRoleFTEDataload As Boolean
        Get
            Return m_AutomatedWICStaffRoleFTEDataload
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_AutomatedWICStaffRoleFTEDataload, value) Then
                m_AutomatedWICStaffRoleFTEDataload = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(AutomatedWICStaffRoleFTEDataload))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as one string; this setter does no splitting or path checking of its contents.
    ''' </summary>
    Public Property CustomSpellCheckDictionaryPaths As String
        Get
            Return m_CustomSpellCheckDictionaryPaths
        End Get
        Set(value As String)
            If Not Object.Equals(m_CustomSpellCheckDictionaryPaths, value) Then
                m_CustomSpellCheckDictionaryPaths = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(CustomSpellCheckDictionaryPaths))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Editable and part of the dirty tracking, unlike PerformExternalAuthentication below, which
    ''' this class never writes.
    ''' </summary>
    Public Property AllowInternalAuthentication As Boolean
        Get
            Return m_AllowInternalAuthentication
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_AllowInternalAuthentication, value) Then
                m_AllowInternalAuthentication = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(AllowInternalAuthentication))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes through SecurityModule.PerformExternalAuthentication on each read. It has no setter,
    ''' takes no part in dirty tracking and raises no notification of its own.
    ''' </summary>
    Public ReadOnly Property PerformExternalAuthentication As Boolean
        Get
            Return SecurityModule.PerformExternalAuthentication
        End Get
    End Property

    ''' <summary>
    ''' Same nullable pattern as PlaceCAPOrderInAdvanceDays: Validate runs on every real change,
    ''' including a change to Nothing, before listeners are notified.
    ''' </summary>
    Public Property SecurityPermissionsGracePeriodMinutes As Integer?
        Get
            Return m_SecurityPermissionsGracePeriodMinutes
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_SecurityPermissionsGracePeriodMinutes, value) Then
                m_SecurityPermissionsGracePeriodMinutes = value
                SetPageDirty(True)
                Validate(NameOf(SecurityPermissionsGracePeriodMinutes))
                RaisePropertyChanged(NameOf(SecurityPermissionsGracePeriodMinutes))
            End If
        End Set
    End Property

    Public Property ClinicDashboardRefreshSeconds As Integer
        Get
            Return m_ClinicDashboardRefreshSeconds
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_ClinicDashboardRefreshSeconds, value) Then
                m_ClinicDashboardRefreshSeconds = value
                ' Marks the page dirty by assigning PageIsDirty directly, rather than through
                ' SetPageDirty(True) as the other setters do.
                PageIsDirty = True
                RaisePropertyChanged(NameOf(ClinicDashboardRefreshSeconds))
            End If
        End Set
    End Property


    Public Property StateCertificationFunctionOrders As ObservableCollection(Of ClinicFunctionOrder)
        Get
            ' Each read builds a new ObservableCollection sorted by DisplayOrder. Adding, removing
            ' or reordering items in what the view receives therefore leaves
            ' m_StateCertificationFunctionOrders untouched, and membership changes only by
            ' assigning a whole collection. Order By is stable: orders 2, 1, 2 come out as 1, 2,
            ' 2, with the two 2s in stored order. A Nothing backing field makes the query throw
            ' ArgumentNullException.
            Return New ObservableCollection(Of ClinicFunctionOrder)(From x In m_StateCertificationFunctionOrders Order By x.DisplayOrder)
        End Get
        Set(value As ObservableCollection(Of ClinicFunctionOrder))
            ' Stores the reference with no equality check and no SetPageDirty call. Replacing the
            ' list notifies the view but leaves the dirty state as it was.
            m_StateCertificationFunctionOrders = value
            RaisePropertyChanged(NameOf(StateCertificationFunctionOrders))
        End Set
    End Property

    ''' <summary>
    ''' Changing the selection counts as an edit and marks the page dirty. Equality uses
    ''' ClinicFunctionOrder's own Equals if it overrides one, and reference identity otherwise.
    ''' </summary>
    Public Property SelectedCertificationNavPage As ClinicFunctionOrder
        Get
            Return m_SelectedCertificationNavPage
        End Get
        Set(value As ClinicFunctionOrder)
            If Not Object.Equals(m_SelectedCertificationNavPage, value) Then
                m_SelectedCertificationNavPage = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(SelectedCertificationNavPage))
            End If
        End Set
    End Property

    ''' <summary>
    ''' One of the fields whose validation errors IsEBTEnabled clears when EBT is switched off; this
    ''' setter, like the CardIssuancesCount setter below, runs no validation itself.
    ''' </summary>
    Public Property PurchasesCount As Integer
        Get
            Return m_PurchasesCount
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_PurchasesCount, value) Then
                m_PurchasesCount = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(PurchasesCount))
            End If
        End Set
    End Property

    Public Property CardIssuancesCount As Integer
        Get
            Return m_CardIssuancesCount
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_CardIssuancesCount, value) Then
                m_CardIssuancesCount = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(CardIssuancesCount))
            End If
        End Set
    End Property

    Public Property IsEBTEnabled As Boolean
        Get
            Return m_IsEBTEnabled
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_IsEBTEnabled, value) Then
                m_IsEBTEnabled = value
                ' Turning EBT off clears the validation errors of the dependent EBT fields and
                ' re-announces them, so the view drops error markers on settings that no longer
                ' apply. Turning it on clears nothing and runs no validation here.
                If Not value Then
                    ClearValidationErrors(NameOf(PurchasesCount))
                    ClearValidationErrors(NameOf(CardIssuancesCount))
                    ClearValidationErrors(NameOf(EbtCardNumberLength))
                    ClearValidationErrors(NameOf(EbtCardIssuerIdentificationNumbers))
                    ClearValidationErrors(NameOf(WICEBTSystemID))
                    ClearValidationErrors(NameOf(WICMISSystemID))
                    ClearValidationErrors(NameOf(EBTStateFIPSCode))
                    ClearValidationErrors(NameOf(EbtAuthenticationTimeout))
                    ClearValidationErrors(NameOf(MessageVersion))
                    ClearValidationErrors(NameOf(IsStandardFoodPackage))
                    ClearValidationErrors(NameOf(IsManualTemplate))
                    ' Errors are cleared before this single multi-name notification, so each
                    ' re-read property finds no errors left to show.
                    RaisePropertyChanged({NameOf(PurchasesCount), NameOf(CardIssuancesCount), NameOf(EbtCardNumberLength), NameOf(EbtCardIssuerIdentificationNumbers), NameOf(WICEBTSystemID), NameOf(WICMISSystemID), NameOf(EBTStateFIPSCode), NameOf(EbtAuthenticationTimeout), NameOf(MessageVersion), NameOf(IsStandardFoodPackage), NameOf(IsManualTemplate)})
                End If
                ' The page is marked dirty in both directions, after any dependent clean-up has
                ' finished.
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(IsEBTEnabled))
            End If
        End Set
    End Property

    ''' <summary>
    ''' No equality guard: assigning the current value again still marks the page dirty and raises
    ''' PropertyChanged, unlike the guarded setters.
    ''' </summary>
    Public Property IsFullyEBT As Boolean
        Get
            Return m_IsFullyEBT
        End Get
        Set(value As Boolean)
            m_IsFullyEBT = value
            SetPageDirty(True)
            RaisePropertyChanged(NameOf(IsFullyEBT))
        End Set
    End Property

    ''' <summary>
    ''' Same unguarded pattern as IsFullyEBT, so a binding that writes back an unchanged value still
    ''' dirties the page.
    ''' </summary>
    Public Property IsCalculateNTEforFIType As Boolean
        Get
            Return m_IsCalculateNTEforFIType
        End Get
        Set(value As Boolean)
            m_IsCalculateNTEforFIType = value
            SetPageDirty(True)
            RaisePropertyChanged(NameOf(IsCalculateNTEforFIType))
        End Set
    End Property


    ''' <summary>
    ''' Stored as the whole number entered, unlike NCCaseloadCalculationHighMultiplier, which
    ''' divides by 100 before storing. No 0 to 100 range is enforced here.
    ''' </summary>
    Public Property MonitoringPercent As Integer
        Get
            Return m_MonitoringPercent
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MonitoringPercent, value) Then
                m_MonitoringPercent = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MonitoringPercent))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The cancellation and reschedule limits are separate counters, each accepted without a range
    ''' check or a link to the other.
    ''' </summary>
    Public Property MaximmumNoOfAppointmentCancellatationAllowedForParticipants As Integer
        Get
            Return m_MaximmumNoOfAppointmentCancellatationAllowedForParticipants
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MaximmumNoOfAppointmentCancellatationAllowedForParticipants, value) Then
                m_MaximmumNoOfAppointmentCancellatationAllowedForParticipants = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaximmumNoOfAppointmentCancellatationAllowedForParticipants))
            End If
        End Set
    End Property

    Public Property MaximmumNoOfAppointmentRescheduleAllowedForParticipants As Integer
        Get
            Return m_MaximmumNoOfAppointmentRescheduleAllowedForParticipants
        End Get
        Set(value As Integer)
            If Not Object.Equals(m_MaximmumNoOfAppointmentRescheduleAllowedForParticipants, value) Then
                m_MaximmumNoOfAppointmentRescheduleAllowedForParticipants = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(MaximmumNoOfAppointmentRescheduleAllowedForParticipants))
            End If
        End Set
    End Property


    ''' <summary>
    ''' The link settings are stored as plain strings with no URL format check. A change to any of
    ''' them marks the page dirty and notifies under that property's name only.
    ''' </summary>
    Public Property PrivacyPolicyLink As String
        Get
            Return m_PrivacyPolicyLink
        End Get
        Set(value As String)
            If Not Object.Equals(m_PrivacyPolicyLink, value) Then
                m_PrivacyPolicyLink = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(PrivacyPolicyLink))
            End If
        End Set
    End Property

    Public Property TelehealthNortariaRegisterLink As String
        Get
            Return m_TelehealthNortariaRegisterLink
        End Get
        Set(value As String)
            If Not Object.Equals(m_TelehealthNortariaRegisterLink, value) Then
                m_TelehealthNortariaRegisterLink = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(TelehealthNortariaRegisterLink))
            End If
        End Set
    End Property

    Public Property TermOfUseLink As String
        Get
            Return m_TermOfUseLink
        End Get
        Set(value As String)
            If Not Object.Equals(m_TermOfUseLink, value) Then
                m_TermOfUseLink = value
                SetPageDirty(True)
                RaisePropertyChanged(NameOf(TermOfUseLink))
            End If
        End Set
    End Property


#End Region

End Class
