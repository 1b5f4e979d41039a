' Drives the screen for creating or editing a fund conversion, which moves an amount from a source
' fund to a target fund for the state agency's federal fiscal year. Choosing a conversion type
' resets the entered values and looks up the two funds' IDs and level-info IDs. It then shows a
' threshold warning, and for Type II it runs the allowable-conversion calculation that later caps
' the amount. The header properties read current remaining balances through those IDs. Saving
' writes a negative transaction on the source, a positive one on the target, the comment thread,
' scanned files and the FundConversion record that links them. A FundConversionHelperVM passed to
' the constructor switches the page into edit mode, and OnSave then updates the existing
' transactions instead.
Option Explicit On

Imports System.ComponentModel
Imports Tormevo.Framework.Validation.Attributes
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Linq
Imports Microsoft.Practices.Composite.Events

Public Class NewFundConversion
    Inherits ViewModelBase

    ''' <summary>
    ''' Create mode: the fiscal year stays selectable, and changing it reloads the conversion types
    ''' and drops the comment thread through OnFiscalYearChanged.
    ''' </summary>
    Sub New()
        MyBase.New()
        PageTitle = "New Fund Conversion"
        ClearAllValidationErrors()
        Initialize()
        AddHandler FundSelector.FundSelectorChanged, AddressOf OnFiscalYearChanged
    End Sub

    ''' <summary>
    ''' Edit mode. SelectedConversionType is assigned before FNSApprovalReceived and TotalConversion
    ''' on purpose, because its setter calls ResetValues, which clears both. Reversing the order
    ''' would wipe the loaded values. The fiscal year is locked, and PageIsDirty is cleared after
    ''' the setters have marked it.
    ''' </summary>
    Sub New(fundconversionVM As FundConversionHelperVM)
        MyBase.New()
        m_fundConversion = fundconversionVM
        Me.FundSelector.SelectedFiscalYear = fundconversionVM.Year
        Me.ConversionTypes = Configuration.Current.FundConversionTypes
        SelectedConversionType = (From _conversiontype As FundConversionType In Me.ConversionTypes Where _conversiontype.ID = m_fundConversion.ConversionType.ID Select _conversiontype).FirstOrDefault
        FNSApprovalReceived = m_fundConversion.FNSApproved
        TotalConversion = m_fundConversion.ToTalConversion
        FundSelector.AgencySelectionVisible = False
        FundSelector.FundSelectionVisible = False
        FundSelector.FiscalYearTypesVisible = False
        FundSelector.SelectedFiscalYearType = "FFY"
        FundSelector.SelectedFiscalYearLabelvisible = True
        FundSelector.IsFiscalYearEnabled = False
        PageIsDirty = False
        ' The stored record supplies the transaction IDs, comment thread and scanned documents
        ' that OnSave and the scanning dialogs work on.
        m_FundConversionObj = FundConversion.GetFundConversionByID(m_fundConversion.ID)
    End Sub

    Private m_ScanningDialogsVM As New ScanningDialogsControlVM
    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Public ReadOnly Property IsScannedDocumentListButtonEnabled As Boolean
        Get
            ' False when no record is loaded or scanned yet, or when it holds no documents.
            ' OnScannerSaveButtonPressed and OnScannedDocumentListSaveButtonPressed raise this
            ' after the dialogs close.
            Return If(m_FundConversionObj Is Nothing OrElse m_FundConversionObj.ScannedDocuments.Count = 0, False, True)
        End Get
    End Property

    Public ReadOnly Property MatchingStateFundHeader As String
        Get
            ' The percentage is the 30/70 match ratio: 30 / 0.7 = 42.857…, rounded to 42.86, so
            ' the header reads "Matching State Fund (42.86%)".
            Return "Matching State Fund (" & Math.Round(30 / 0.7, 2) & "%)"
        End Get
    End Property
    Public ReadOnly Property IsFMFundConversion As Boolean
        Get
            Return SelectedConversionType IsNot Nothing AndAlso SelectedConversionType.ID = FundConversionType.FMFood
        End Get
    End Property
    Private m_MatchingStateFunds As Decimal
    Public ReadOnly Property MatchingStateFunds As Decimal
        Get
            If Not TotalConversion = 0 Then
                ' Treats TotalConversion as the 70% share and returns the matching 30%. For
                ' example, a conversion of 700 gives 700 / 0.7 * 0.3 = 300. It is recomputed on
                ' every read, and the TotalConversion setter raises this property's change.
                m_MatchingStateFunds = (CType(TotalConversion, Double) / 0.7) * 0.3
            Else
                m_MatchingStateFunds = 0
            End If
            Return m_MatchingStateFunds
        End Get
    End Property
    Public ReadOnly Property IsNsatoFood As Boolean
        Get
            Return SelectedConversionType IsNot Nothing AndAlso SelectedConversionType.ID = FundConversionType.NSAtoFood
        End Get
    End Property
    Private m_NSAFundsRemaining As Decimal
    Public ReadOnly Property NSAFundsRemaining As Decimal
        Get
            ' Computed on every read from the current source balance, so it shows what is left in
            ' the source fund after the entered conversion. For example, a balance of 1,000 less a
            ' conversion of 250 gives 750.
            m_NSAFundsRemaining = SourceFundAmount - TotalConversion
            Return m_NSAFundsRemaining
        End Get
    End Property


    Public ReadOnly Property IsConversionTypeEnabled As Boolean
        Get
            ' The type can be chosen only in create mode, when no FundConversionHelperVM was
            ' passed in.
            Return If(m_fundConversion Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' Set by InitializeSourceandTargetFundValues from the chosen type and the state fiscal year.
    ''' The balance getters and the create branch of OnSave read them.
    ''' </summary>
    Private Property SourceFundID As Integer
    Private Property TargetFundID As Integer
    Private Property SourceLevelinfoID As Integer
    Private Property TargetLevelinfoID As Integer

    Public Property FNSApprovalReceived() As Boolean

        Get
            Return m_FNSApprovalReceived
        End Get

        Set(value As Boolean)
            m_FNSApprovalReceived = value
            Validate("FNSApprovalReceived")
            RaisePropertyChanged("FNSApprovalReceived")
        End Set
    End Property

    Public ReadOnly Property IsFNSVisible As Boolean
        Get
            If SelectedConversionType IsNot Nothing Then
                If SelectedConversionType.ID = FundConversionType.FMFood Then
                    Return False
                Else
                    Return True
                End If
            Else
                ' Nothing converts to False for a Boolean, so the FNS checkbox and its validation
                ' stay off until a type is chosen.
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property IsTypeIIDataVisible As Boolean
        Get
            If SelectedConversionType IsNot Nothing Then
                Return If(SelectedConversionType.ID = FundConversionType.TypeII, True, False)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Starts True. ResetValues, the threshold warning, a failed fund lookup and the Type II
    ''' unfunded count all change it.
    ''' </summary>
    Private m_IsSaveEnabled As Boolean = True
    Public Property IsSaveEnabled As Boolean
        Get
            Return m_IsSaveEnabled
        End Get
        Set(value As Boolean)
            m_IsSaveEnabled = value
            RaisePropertyChanged("IsSaveEnabled")
        End Set
    End Property

    Public ReadOnly Property IsHeaderDataVisible As Boolean
        Get
            Return If(SelectedConversionType Is Nothing, False, True)
        End Get
    End Property
    ''' <summary>
    ''' Used in the balance headers, in the validation message for over-balance amounts and in the
    ''' threshold warning text.
    ''' </summary>
    Private Property SourceFundName As String
    Private Property TargetFundName As String

    Public Property ConversionTypes() As IList(Of FundConversionType)
        Get
            Return m_ConversionTypes
        End Get
        Set(value As IList(Of FundConversionType))
            m_ConversionTypes = value
            RaisePropertyChanged("ConversionTypes")
        End Set
    End Property

    Public Property FundSelector() As FundSelector
        Get
            ' Created lazily with the page's permission code, so the constructors can configure it
            ' on first access.
            If (m_FundSelector Is Nothing) Then
                m_FundSelector = New FundSelector(AppPermissionCode)
            End If
            Return m_FundSelector
        End Get
        Set(value As FundSelector)
            ' Only a change of fiscal year ID marks the page dirty. Replacing the selector with
            ' one for the same year does not.
            If m_FundSelector.SelectedFiscalYear.ID <> value.SelectedFiscalYear.ID Then
                PageIsDirty = True
            End If
            m_FundSelector = value
            RaisePropertyChanged("FundSelector")
        End Set
    End Property

    Public ReadOnly Property SourceFundHeader() As String
        Get
            Return SourceFundName & " Remaining Balance"
        End Get
    End Property


    Public ReadOnly Property TargetFundHeader() As String
        Get
            Return TargetFundName & " Remaining Balance"
        End Get
    End Property

    Private m_SourceFundAmount As Decimal
    Public ReadOnly Property SourceFundAmount() As Decimal
        Get
            ' The balance query runs only while TargetFundID is nonzero, because the Integer is
            ' read as a Boolean. Otherwise the last fetched value is returned, which starts at 0.
            ' The SelectedConversionType setter raises this property, so bindings re-read it after
            ' the IDs are set.
            If Me.TargetFundID Then
                m_SourceFundAmount = StateAccountingYearEndConversion.GetNetRemainingBalance(FundSelector.SelectedFiscalYear, AppUser.GetStateAgencyID, Me.SourceFundID)
            End If
            Return m_SourceFundAmount
        End Get
    End Property

    Private m_TargetFundAmount As Decimal
    Public ReadOnly Property TargetFundAmount() As Decimal
        Get
            ' ShowWarningMessage also reads this value and compares it against the configured
            ' thresholds, so each read queries the current net remaining balance.
            If Me.TargetFundID Then
                m_TargetFundAmount = StateAccountingYearEndConversion.GetNetRemainingBalance(FundSelector.SelectedFiscalYear, AppUser.GetStateAgencyID, Me.TargetFundID)
            End If
            Return m_TargetFundAmount
        End Get
    End Property


    Private m_AGP As Decimal
    Public Property AGP() As Decimal
        Get
            ' The stored AGP keeps full precision, but readers, including FundedParticipantCount
            ' and RemainingGrant, get the value rounded to 2 places.
            Return Math.Round(m_AGP, 2)
        End Get
        Set(value As Decimal)
            m_AGP = value
            RaisePropertyChanged("AGP")
        End Set
    End Property


    Private m_MonthsRemaining As Integer
    Public Property MonthsRemaining() As Integer
        Get
            Return m_MonthsRemaining
        End Get
        Set(value As Integer)
            m_MonthsRemaining = value
            RaisePropertyChanged("MonthsRemaining")
        End Set
    End Property

    Private m_RemainingGrant As Decimal
    Public Property RemainingGrant() As Decimal
        Get
            Return Math.Round(m_RemainingGrant, 2)
        End Get
        Set(value As Decimal)
            m_RemainingGrant = value
            RaisePropertyChanged("RemainingGrant")
        End Set
    End Property

    ''' <summary>
    ''' Holds the last computed funded count, which is kept when AGP is 0.
    ''' </summary>
    Private m_FundedParticipantCount As Integer
    Private m_TotalFundedParticipantCount As Integer
    Public Property TotalFundedParticipantCount() As Integer
        Get
            Return m_TotalFundedParticipantCount
        End Get
        Set(value As Integer)
            m_TotalFundedParticipantCount = value
            RaisePropertyChanged("TotalFundedParticipantCount")
        End Set
    End Property


    Public ReadOnly Property FundedParticipantCount() As Integer
        Get
            If Not AGP = 0 Then
                ' Annual NSA funding divided by AGP gives participant-months, and dividing by 12
                ' gives participants per month. For example, 120,000 / 50 / 12 = 200. The CType to
                ' Integer rounds, it does not truncate. m_NSABeginingAnnualFundingAmount must be
                ' loaded before this is read, as calculateAllowableConversionForTypeII does.
                m_FundedParticipantCount = CType((m_NSABeginingAnnualFundingAmount / AGP) / 12, Integer)
            End If
            Return m_FundedParticipantCount
        End Get

    End Property

    Private m_ActualParticipationCount As Integer
    Public Property ActualParticipationCount() As Integer
        Get
            Return m_ActualParticipationCount
        End Get
        Set(value As Integer)
            ' Raises no change notification. Bindings learn of the new value from the list raised
            ' by the SelectedConversionType setter.
            m_ActualParticipationCount = value
        End Set
    End Property

    Private m_UnfundedParticipationCount As Integer
    Public Property UnfundedParticipationCount() As Integer
        Get
            Return m_UnfundedParticipationCount
        End Get
        Set(value As Integer)
            m_UnfundedParticipationCount = value
            ' Writes the field directly without notification.
            ' calculateAllowableConversionForTypeII raises IsSaveEnabled after it finishes, and
            ' the SelectedConversionType setter raises it again afterwards.
            m_IsSaveEnabled = If(m_UnfundedParticipationCount > 0, True, False)
            ' A count of zero or less means nothing can be converted under Type II, so the user is
            ' told and Save stays disabled.
            If m_UnfundedParticipationCount <= 0 Then
                ShowMessageBox(StringTable.Finance.FundConversionMessages.InformationalMessages.ZeroUnfundedParticipants, "No Unfunded Participants", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)

            End If
        End Set
    End Property
    Private m_UnfundedParticipantsAmount As Decimal
    Public Property UnfundedParticipantsAmount() As Decimal
        Get
            Return m_UnfundedParticipantsAmount
        End Get
        Set(value As Decimal)
            m_UnfundedParticipantsAmount = value
        End Set
    End Property
    Private m_VendorCollectionsAmount As Decimal
    Public Property VendorCollectionsAmount() As Decimal
        Get
            Return m_VendorCollectionsAmount
        End Get
        Set(value As Decimal)
            m_VendorCollectionsAmount = value
        End Set
    End Property
    Private m_AllowableConversion As Decimal
    Public Property AllowableConversion() As Decimal
        Get
            Return m_AllowableConversion
        End Get
        Set(value As Decimal)
            m_AllowableConversion = value
        End Set
    End Property


    Private m_TotalConversion As Decimal
    Public Property TotalConversion() As Decimal
        Get
            Return m_TotalConversion
        End Get
        Set(value As Decimal)
            ' Only a real change marks the page dirty. CheckPreSaveValidation reassigns the same
            ' value without making the page dirty.
            If m_TotalConversion <> value Then
                PageIsDirty = True
            End If
            m_TotalConversion = value
            ' The two derived amounts are computed from this value, so they must be re-read
            ' whenever it changes.
            RaisePropertyChanged("TotalConversion", "NSAFundsRemaining", "MatchingStateFunds")
            Validate("TotalConversion")
        End Set
    End Property
    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_SelectedConversionType As FundConversionType
    Private m_FundLookupFailed As Boolean

    Public Property SelectedConversionType() As FundConversionType
        Get
            Return m_SelectedConversionType
        End Get
        Set(value As FundConversionType)
            ' The order matters. The field is stored first so that the validations run by
            ' ResetValues see the new type. The IDs must be resolved before the threshold check
            ' reads TargetFundAmount. A failed lookup overrides every earlier decision about
            ' whether Save is enabled.
            m_SelectedConversionType = value
            ResetValues()
            InitializeSourceandTargetFundValues()
            ' FM Food conversions never warn. For the other types, Save is disabled while the
            ' target balance is above its threshold, and an informational box names the target
            ' fund.
            If m_SelectedConversionType IsNot Nothing AndAlso m_SelectedConversionType.ID <> FundConversionType.FMFood Then
                IsSaveEnabled = If(ShowWarningMessage(), False, True)
                If ShowWarningMessage() Then
                    ShowMessageBox(Me.TargetFundName & " " & StringTable.Finance.FundConversionMessages.InformationalMessages.FundConversionNotPossible, "Conversion Message", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnOkPressed, False)
                End If

            End If
            If m_SelectedConversionType IsNot Nothing AndAlso m_SelectedConversionType.ID = FundConversionType.TypeII Then
                calculateAllowableConversionForTypeII()
            End If
            ' A failed fund lookup leaves the fund IDs unresolved, so Save is disabled whatever
            ' the warning check decided.
            If m_FundLookupFailed Then IsSaveEnabled = False
            RaisePropertyChanged("SelectedConversionType",
                                 "SourceFundHeader",
                                 "TargetFundHeader",
                                 "SourceFundAmount",
                                 "TargetFundAmount",
                                 "IsHeaderDataVisible",
                                 "FundsPerParticipant",
                                 "FundedParticipantCount",
                                 "ActualParticipationCount",
                                 "UnfundedParticipationCount",
                                 "UnfundedParticipantsAmount",
                                 "VendorCollectionsAmount",
                                 "VendorCollectionsAmount",
                                 "AllowableConversion",
                                 "IsFNSVisible",
                                 "IsTypeIIDataVisible",
                                 "ShowWarningMessage",
                                 "IsSaveEnabled",
                                 "IsNsatoFood",
                                 "NSAFundsRemaining",
                                 "IsFMFundConversion")
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Created on first read and nulled by ResetValues and OnFiscalYearChanged, so the next
            ' read builds a fresh one. In edit mode it opens the stored thread when the helper
            ' carries a nonzero thread ID.
            If Me.m_ThreadedCommentsVM Is Nothing Then
                If m_fundConversion IsNot Nothing AndAlso m_fundConversion.CommentthreadID <> 0 Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_fundConversion.CommentthreadID})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                ' Any add, edit or delete of a comment can make the page dirty through
                ' NotifyThreadedCommentsUpdated.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated

            End If

            Return Me.m_ThreadedCommentsVM
        End Get

    End Property
    Private m_fundConversion As FundConversionHelperVM
    Private m_FundConversionObj As FundConversion
    ''' <summary>
    ''' The conversion can be saved and scanned for unless the page is read-only for the user's
    ''' permission (AppPermissionCode).
    ''' </summary>
    Private Function IsPageEditableBasedOnPermissions() As Boolean
        ' Both Save and Scan use this as their can-execute check.
        Return Not PageIsReadOnly
    End Function

    Public ReadOnly Property OnSaveCommand() As ICommand
        Get
            ' A new RelayCommand is built on each read. The permission check is evaluated by the
            ' command itself.
            Return New RelayCommand(AddressOf OnSave, Function() IsPageEditableBasedOnPermissions())
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private m_FundSelector As FundSelector
    Private m_ConversionTypes As IList(Of FundConversionType)
    Private m_FNSApprovalReceived As Boolean
    Private m_NSABeginingAnnualFundingAmount As Decimal

#Region "Initialize"


    Private Sub Initialize()
        Me.ConversionTypes = Configuration.Current.FundConversionTypes
        Me.FundSelector.AgencySelectionVisible = False
        Me.FundSelector.FundSelectionVisible = False
        Me.FundSelector.IsFiscalYearEnabled = True
        Me.FundSelector.FiscalYearTypesVisible = False
        Me.FundSelector.SelectedFiscalYearType = "FFY"
        Me.FundSelector.SelectedFiscalYearLabelvisible = True
        Me.HelpLink = Help.Perform_a_Fund_Conversion
    End Sub

#End Region

#Region "Scanning"

    Public ReadOnly Property ScanCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnScan, Function() IsPageEditableBasedOnPermissions())
        End Get
    End Property

    Public ReadOnly Property ViewScannedDocsCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnViewScannedDocs)
        End Get
    End Property

    ''' <summary>
    ''' Selected scanned documents
    ''' </summary>
    Private m_FundConversionToScan As New FundConversion

    ''' <summary>
    ''' Click handler for the scan button
    ''' </summary>
    Private Sub OnScan(param As Object)
        ' The permission code is set before each dialog opens, because the same dialogs VM serves
        ' both scanning and listing.
        m_ScanningDialogsVM.AppPermissionCode = AppPermission.FinanceFundConversion

        ' For a new conversion, a fresh FundConversion holds the scanned documents until save. The
        ' create branch of OnSave then fills in and saves this same object, so the documents stay
        ' attached.
        If m_FundConversionObj Is Nothing Then
            m_FundConversionObj = New FundConversion
        End If
        m_ScanningDialogsVM.OpenScannerDialog(m_FundConversionObj.ScannedDocuments, AddressOf Me.OnScannerSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnViewScannedDocs(e As Object)
        m_ScanningDialogsVM.AppPermissionCode = AppPermission.FinanceFundConversion
        ' This dereferences m_FundConversionObj without a check. It depends on a loaded or scanned
        ' record existing, which is what IsScannedDocumentListButtonEnabled reports.
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_FundConversionObj.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnScannedDocumentListSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    Private Sub OnScannerSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

#End Region

#Region "Commands"


    ''' <summary>
    ''' Callers must ensure SelectedConversionType is not Nothing. Food-to-NSA and Type II compare
    ''' the NSA target balance against NSAThreshold, and NSA-to-Food compares the Food balance
    ''' against FoodThreshold. Any other type returns False.
    ''' </summary>
    Private Function ShowWarningMessage() As Boolean
        Select Case SelectedConversionType.ID
            Case FundConversionType.FoodToNSA,
                 FundConversionType.TypeII
                If Me.TargetFundAmount > SystemConfiguration.Current.NSAThreshold Then
                    Return True
                End If

            Case FundConversionType.NSAtoFood
                If Me.TargetFundAmount > SystemConfiguration.Current.FoodThreshold Then
                    Return True
                End If
            Case FundConversionType.FMFood
        End Select

        Return False

    End Function
    Private Sub OnFiscalYearChanged()
        ' The list is assigned twice, first empty and then from configuration, so bound views are
        ' notified of a change each time.
        ConversionTypes = New List(Of FundConversionType)
        Me.ConversionTypes = Configuration.Current.FundConversionTypes
        ' The comment thread belongs to the previous selection. Dropping it makes
        ' ThreadedCommentsVM build a new one on its next read.
        m_ThreadedCommentsVM = Nothing
        RaisePropertyChanged("ThreadedCommentsVM")

    End Sub

    Private Sub InitializeSourceandTargetFundValues()

        ' Cleared on each run so that a later successful lookup enables Save again. When no type
        ' is selected, the earlier IDs and names are left as they were.
        m_FundLookupFailed = False
        Try
            If Me.SelectedConversionType IsNot Nothing Then

                'load source and target fundvalues
                Select Case Me.SelectedConversionType.ID

                    Case FundConversionType.FoodToNSA, FundConversionType.TypeII
                        Me.SourceFundName = "Food"
                        Me.TargetFundName = "NSA"

                        ' Level-info IDs and fund IDs are looked up by expense/revenue category
                        ' for the state fiscal year. The balances and the saved transactions use
                        ' the federal fiscal year.
                        Me.SourceLevelinfoID = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(Me.FundSelector.SelectedStatefiscalYear.ID, StateCostReporting.ExpenseandRevenueCategories.Food).ID
                        Me.TargetLevelinfoID = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(Me.FundSelector.SelectedStatefiscalYear.ID, StateCostReporting.ExpenseandRevenueCategories.NSA).ID

                        Me.SourceFundID = Fund.GetFundIDByExpenseRevenueCategory(StateCostReporting.ExpenseandRevenueCategories.Food, FundSelector.SelectedStatefiscalYear.ID)
                        Me.TargetFundID = Fund.GetFundIDByExpenseRevenueCategory(StateCostReporting.ExpenseandRevenueCategories.NSA, FundSelector.SelectedStatefiscalYear.ID)

                    Case FundConversionType.NSAtoFood
                        Me.SourceFundName = "NSA"
                        Me.TargetFundName = "Food"

                        Me.SourceLevelinfoID = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(Me.FundSelector.SelectedStatefiscalYear.ID, StateCostReporting.ExpenseandRevenueCategories.NSA).ID
                        Me.TargetLevelinfoID = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(Me.FundSelector.SelectedStatefiscalYear.ID, StateCostReporting.ExpenseandRevenueCategories.Food).ID
                        Me.SourceFundID = Fund.GetFundIDByExpenseRevenueCategory(StateCostReporting.ExpenseandRevenueCategories.NSA, FundSelector.SelectedStatefiscalYear.ID)
                        Me.TargetFundID = Fund.GetFundIDByExpenseRevenueCategory(StateCostReporting.ExpenseandRevenueCategories.Food, FundSelector.SelectedStatefiscalYear.ID)
                    Case FundConversionType.FMFood
                        Me.SourceFundName = "FM Admin"
                        Me.TargetFundName = "FM Food"

                        Me.SourceLevelinfoID = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(Me.FundSelector.SelectedStatefiscalYear.ID, StateCostReporting.ExpenseandRevenueCategories.FMAdmin).ID
                        Me.TargetLevelinfoID = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(Me.FundSelector.SelectedStatefiscalYear.ID, StateCostReporting.ExpenseandRevenueCategories.FMFood).ID
                        Me.SourceFundID = Fund.GetFundIDByExpenseRevenueCategory(StateCostReporting.ExpenseandRevenueCategories.FMAdmin, FundSelector.SelectedStatefiscalYear.ID)
                        Me.TargetFundID = Fund.GetFundIDByExpenseRevenueCategory(StateCostReporting.ExpenseandRevenueCategories.FMFood, FundSelector.SelectedStatefiscalYear.ID)
                End Select
            End If

        Catch ex As Exception
            ' Any lookup exception, for example when a category has no account for the year, is
            ' reported in the status bar instead of failing the selection. The
            ' SelectedConversionType setter then disables Save.
            m_FundLookupFailed = True
            PostStatusMessage(StringTable.Finance.FundConversionMessages.InformationalMessages.ChartOfAccountsNotDefined)
        End Try
    End Sub

    Private Sub ResetValues()

        ' Assigning through the setters, not the fields, re-runs validation and change
        ' notification. Nothing converts to 0 for TotalConversion and to False for
        ' FNSApprovalReceived.
        TotalConversion = Nothing
        FNSApprovalReceived = Nothing
        IsSaveEnabled = True

        m_ThreadedCommentsVM = Nothing
        RaisePropertyChanged("ThreadedCommentsVM")
    End Sub
#End Region

#Region "Calculations"
    Private m_NumberClosedMonths As Integer
    Private Sub calculateAllowableConversionForTypeII()

        ' The count is reset first because the loop below adds into it.
        ActualParticipationCount = 0
        m_NumberClosedMonths = 0
        ' AGP is computed for the federal fiscal year and agency. Everything later in this method
        ' is derived from it, the participation counts and the annual NSA funding.
        AGP = FundConversion.CalculateAGPForTYPEIIConversion(Me.FundSelector.SelectedFiscalYear, AppUser.GetStateAgencyID())

        Dim stateAgencyID = AppUser.GetStateAgencyID()
        Dim participationMonths As List(Of ParticipationMonth) = ParticipationMonth.GetInRange(Me.FundSelector.SelectedFiscalYear.StartDate, Me.FundSelector.SelectedFiscalYear.EndDate)
        Dim closedMonthIDs As List(Of Integer) = MonthEndClose.GetClosedParticipationMonthIDs(stateAgencyID)
        For Each particationMonths As ParticipationMonth In participationMonths
            ' Only months that are closed for the agency count. The number of such months becomes
            ' the elapsed months, and 12 minus it becomes MonthsRemaining.
            If closedMonthIDs.Contains(particationMonths.ID) Then
                Me.ActualParticipationCount = Me.ActualParticipationCount + Participation.GetParticipationCountByStateAgencyAndMonth(stateAgencyID, particationMonths.Month, particationMonths.Year)
                m_NumberClosedMonths += 1
            End If
        Next

        ' This must be loaded before FundedParticipantCount is read on the next lines, because
        ' that getter divides this amount by AGP.
        m_NSABeginingAnnualFundingAmount = GrantAllocation.GetFundAmountByFiscalYear(AppUser.GetStateAgencyID(), TargetFundID, FundSelector.SelectedFiscalYear.ID)


        ' Worked example: AGP 50, 4 closed months with a summed participation of 1,000, and a
        ' funded count of 200. That gives 8 months remaining and a remaining grant of 400. The
        ' total funded count is 800, so 200 participants are unfunded and their amount is 80,000.
        ' Vendor collections of 5,000 leave an allowable conversion of 75,000.
        MonthsRemaining = 12 - m_NumberClosedMonths
        RemainingGrant = MonthsRemaining * AGP
        TotalFundedParticipantCount = FundedParticipantCount * m_NumberClosedMonths

        Dim unfundedCount As Integer = (Me.ActualParticipationCount - TotalFundedParticipantCount)
        ' Participation below the funded level is clamped to zero. The UnfundedParticipationCount
        ' setter then disables Save and shows the no-unfunded-participants message.
        If unfundedCount < 0 Then
            unfundedCount = 0
        End If
        UnfundedParticipationCount = unfundedCount

        UnfundedParticipantsAmount = UnfundedParticipationCount * RemainingGrant


        VendorCollectionsAmount = StateAccountingPreTransaction.GetVendorCollections(AppUser.GetStateAgencyID(), Me.FundSelector.SelectedStatefiscalYear.ID)

        ' This result is the upper limit that Validate applies to TotalConversion for Type II
        ' conversions.
        AllowableConversion = UnfundedParticipantsAmount - VendorCollectionsAmount
        RaisePropertyChanged("IsSaveEnabled")
    End Sub

#End Region


#Region "Save Cancel"

    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        ' Marks the page dirty only when the comment VM itself reports unsaved changes.
        If Me.m_ThreadedCommentsVM IsNot Nothing AndAlso Me.m_ThreadedCommentsVM.PageIsDirty Then
            PageIsDirty = True
        End If

    End Sub

    Public Overrides Property PageIsDirty As Boolean
        Get
            ' Reading this creates the comment VM if needed, so unsaved comments alone count as
            ' unsaved page changes.
            Return MyBase.PageIsDirty OrElse Me.ThreadedCommentsVM.PageIsDirty
        End Get
        Set(value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

    Public Sub OnSave(e As Object)
        ' Forces validation of fields the user never edited, so IsValid also reflects their rules.
        CheckPreSaveValidation()

        Try
            If IsValid() Then
                ClearAllValidationErrors()
                IsValidationErrorSummaryVisible = False
                Dim fromSta As New StateAccountingTransaction
                Dim toSta As New StateAccountingTransaction

                ' Edit path, taken when the page was opened with a helper or the record already
                ' has a source transaction. The two stored transactions are reloaded and get the
                ' new amount, negative on the source and positive on the target, stamped with the
                ' current time.
                If m_fundConversion IsNot Nothing OrElse (m_FundConversionObj IsNot Nothing AndAlso m_FundConversionObj.FromStateAccountingTransactionID <> 0) Then

                    fromSta = StateAccountingTransaction.GetStateAccountingTransactionByID(m_FundConversionObj.FromStateAccountingTransactionID)
                    With fromSta
                        .TransactionAmount = -TotalConversion
                        .TransactionDateTime = TormevoDateTime.Now
                    End With
                    fromSta.SaveTransaction()

                    toSta = StateAccountingTransaction.GetStateAccountingTransactionByID(m_FundConversionObj.ToStateAccountingTransactionID)
                    With toSta
                        .TransactionAmount = TotalConversion
                        .TransactionDateTime = TormevoDateTime.Now
                    End With
                    toSta.SaveTransaction()

                    ' In edit mode the comment thread is saved only when it has changes, and its
                    ' ID is copied onto the record only if that save succeeds.
                    If Me.ThreadedCommentsVM.PageIsDirty Then
                        If Me.ThreadedCommentsVM.SaveCommentThread(False) Then
                            m_FundConversionObj.CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                        End If
                    End If

                    With m_FundConversionObj
                        .ConversionAppUserID = AppUser.LoggedInUser.ID
                    End With
                    If m_FundConversionObj.ScannedDocuments IsNot Nothing AndAlso m_FundConversionObj.ScannedDocuments.Count > 0 Then
                        'save files
                        FileService.Current.SaveFiles(Of FundConversionToScannedDocument)(m_FundConversionObj.ScannedDocuments)
                    End If
                    m_FundConversionObj.save()

                Else
                    Dim convertDate As Date
                    ' New conversions are dated today, clamped to the fiscal year's end. For
                    ' example, saving after a year that has already ended dates both transactions
                    ' on its EndDate, so they fall inside that year.
                    If TormevoDate.Today > Me.FundSelector.SelectedFiscalYear.EndDate Then
                        convertDate = Me.FundSelector.SelectedFiscalYear.EndDate
                    Else
                        convertDate = TormevoDate.Today
                    End If
                    With fromSta
                        .LevelInfoID = SourceLevelinfoID
                        .TransactionAmount = -TotalConversion
                        .TransactionDateTime = convertDate
                        .FederalFiscalYearID = Me.FundSelector.SelectedFiscalYear.ID
                        .AccountingString = "Fund Conversion"
                        .Description = "Fund Conversion"
                        .AccountingTransactionId = "Fund Conversion"
                        .StateAgencyID = AppUser.GetStateAgencyID
                    End With
                    ' The transactions are saved first because their returned IDs are written onto
                    ' the FundConversion record below.
                    Dim fromSTid As Integer = fromSta.SaveTransaction()

                    With toSta
                        .LevelInfoID = TargetLevelinfoID
                        .TransactionAmount = TotalConversion
                        .TransactionDateTime = convertDate
                        .FederalFiscalYearID = Me.FundSelector.SelectedFiscalYear.ID
                        .AccountingString = "Fund Conversion"
                        .Description = "Fund Conversion"
                        .AccountingTransactionId = "Fund Conversion"
                        .StateAgencyID = AppUser.GetStateAgencyID
                    End With
                    Dim toSTid As Integer = toSta.SaveTransaction()

                    Dim commentSaved As Boolean = Me.ThreadedCommentsVM.SaveCommentThread(False)

                    If m_FundConversionObj Is Nothing Then
                        m_FundConversionObj = New FundConversion
                    End If

                    With m_FundConversionObj
                        .FiscalYearID = Me.FundSelector.SelectedFiscalYear.ID
                        .StateAgencyID = AppUser.GetStateAgencyID
                        ' FNS approval is stored only for types where the checkbox is shown, which
                        ' means every type except FM Food.
                        If IsFNSVisible Then
                            .FNSApproved = FNSApprovalReceived
                        End If
                        .FundConversionTypeID = SelectedConversionType.ID
                        .CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                        .ConversionAppUserID = AppUser.LoggedInUser.ID
                        .ConversionDate = TormevoDate.Today
                        .FromStateAccountingTransactionID = fromSTid
                        .ToStateAccountingTransactionID = toSTid
                        .AllowableConversion = AllowableConversion
                    End With
                    If m_FundConversionObj.ScannedDocuments IsNot Nothing AndAlso m_FundConversionObj.ScannedDocuments.Count > 0 Then
                        'save files
                        FileService.Current.SaveFiles(Of FundConversionToScannedDocument)(m_FundConversionObj.ScannedDocuments)
                    End If
                    m_FundConversionObj.save()

                End If
                ' Cleared only after a successful save. A validation failure shows the error
                ' summary instead, and an exception posts the failure warning.
                PageIsDirty = False
                PostStatusMessage(StringTable.Finance.FundConversionMessages.InformationalMessages.FundConversionSaveSuccess, StatusMessageTypeEnum.Informational)
            Else
                IsValidationErrorSummaryVisible = True

            End If
        Catch ex As Exception
            PostStatusMessage(StringTable.Finance.FundConversionMessages.InformationalMessages.FundConversionSaveFail, StatusMessageTypeEnum.Warning)
        End Try
    End Sub

    Public Sub OnCancel(e As Object)
        ' Cancel navigates back by publishing the navigation event. It does not check PageIsDirty.
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#Region "MessageBox"


    Private Sub ShowMessage()

        ShowMessageBox("Fund Conversion is not available because there are no unfunded participants", "Conversion Message", MessageBoxButton.OK, MessageBoxImage.Information, AddressOf OnOkPressed, False)

    End Sub

    Private Sub OnOkPressed(param As MessageBoxButtonPressedEventArgs)
        ' Used as the callback of the conversion-not-possible message and hides the popup.
        ShowPopup = False
    End Sub


#End Region
    Public Overrides Sub CheckPreSaveValidation()

        ' Reassigning each field to its own value runs its setter and so its Validate call.
        ' TotalConversion does not mark the page dirty when the value is unchanged.
        If Not HasBeenValidated("FNSApprovalReceived") Then
            FNSApprovalReceived = m_FNSApprovalReceived
        End If

        If Not HasBeenValidated("TotalConversion") Then
            TotalConversion = m_TotalConversion
        End If

    End Sub

    Public Overloads Sub Validate(propertyName As String)
        ' Earlier errors for the property are cleared first, so each call reflects only the
        ' current value.
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "FNSApprovalReceived") Then
            ' The approval is required only when the FNS checkbox is visible, which is for any
            ' selected type other than FM Food.
            If IsFNSVisible And Not (FNSApprovalReceived) Then
                AddValidationError("FNSApprovalReceived", StringTable.Finance.FundConversionMessages.ValidationErrorMessages.FNSApprovalReceived, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "TotalConversion") Then

            ' Only negative amounts fail here. Zero passes this check.
            If TotalConversion < 0 Then
                AddValidationError("TotalConversion", StringTable.Finance.FundConversionMessages.ValidationErrorMessages.TotalConversionZeroAMount, MessageType.Erratum)

            ElseIf SelectedConversionType IsNot Nothing AndAlso SelectedConversionType.ID = FundConversionType.TypeII Then
                If TotalConversion > AllowableConversion Then
                    AddValidationError("TotalConversion", StringTable.Finance.FundConversionMessages.ValidationErrorMessages.TotalConversiontoAllowableForTypeII, MessageType.Erratum)

                End If

            Else
                ' Other types may convert up to the source balance plus, in edit mode, the amount
                ' already recorded for this conversion. For example, a balance of 500 while
                ' editing a 200 conversion allows up to 700.
                If TotalConversion > SourceFundAmount + If(m_fundConversion IsNot Nothing, m_fundConversion.ToTalConversion, 0D) Then
                    AddValidationError("TotalConversion", "Total conversion amount cannot be greater than the " & SourceFundHeader & ".", MessageType.Erratum)

                End If
            End If

        End If
    End Sub

End Class
