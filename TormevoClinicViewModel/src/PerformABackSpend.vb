' A view model for recording a back spend against one of three grant funds. Construction builds a
' fund selector limited to the current federal fiscal year's senior citizen, KanCare and DD grant
' funds, then Initialize loads the obligation, the grant amount and any saved back spend for the
' selected fund and year. Changing the fund clears the page state and runs Initialize again. The
' prior approval choice sets ConversionAmount, the cap that Validate applies to
' TotalSpendBackAmount. OnSave either inserts a new back spend through a helper object or updates
' the two existing accounting transactions and the conversion record, then reloads that record.
Option Explicit On 

Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events

Public Class PerformABackSpend


    Inherits ViewModelBase

#Region "Constructors"

    Sub New()
        m_ScanningDialogsVM = New ScanningDialogsControlVM
        m_MessageBoxVM = New MessageBoxVM
        ' Hands the message box view model created above to the base class property, so both refer
        ' to the same instance.
        Me.MessageBoxVM = m_MessageBoxVM

        Me.PageIsDirty = False
        ClearAllValidationErrors()

        ' The permission code and fiscal year settings are passed as they stand; agency and year
        ' type pickers are hidden, so only the fund can change.
        m_FundSelector = New FundSelector(50043) With {
            .AgencySelectionVisible = False,
            .FiscalYearTypesVisible = False,
            .SelectedFiscalYearType = "FFY",
            .SelectedFiscalYearLabelvisible = True,
            .IsFundFocusedElement = True
        }
        ' Every fund change goes through OnFundselectorchanged, which resets the page and calls
        ' Initialize again.
        AddHandler m_FundSelector.FundSelectorChanged, AddressOf OnFundselectorchanged

        Dim SeniorCitiOneTimeGrant As Integer = Fund.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryEnum.SeniorCitizen, FiscalYear.GetCurrent(YearTypeEnum.FFY).ID)
        Dim KanCareGrant As Integer = Fund.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryEnum.KanCare, FiscalYear.GetCurrent(YearTypeEnum.FFY).ID)
        Dim DDGrant As Integer = Fund.GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryEnum.DDGrants, FiscalYear.GetCurrent(YearTypeEnum.FFY).ID)

        Dim availableFunds As IList(Of Fund) = Fund.GetAllFunds()
        ' Keeps only funds whose ID matches one of the three category lookups, mapped ID to name
        ' for the selector's list.
        m_FundSelector.Funds = availableFunds.Where(Function(_fund) _fund.ID = SeniorCitiOneTimeGrant Or _fund.ID = KanCareGrant Or _fund.ID = DDGrant).Select(Function(_fund) _fund).ToDictionary(Function(_fund) _fund.ID, Function(_fund) _fund.Name)

        ' Runs last, because Initialize reads the fund selector's selected fund and fiscal year
        ' set up above.
        Initialize()
    End Sub
#End Region


#Region " Scanning "

    Private m_ScanningDialogsVM As ScanningDialogsControlVM

    ' Public property for ScanningDialogsVm
    Public ReadOnly Property ScanningDialogsVM As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    ''' <summary>
    ''' True only when a conversion record exists and holds at least one scanned document;
    ''' OnViewScannedDocs reads that record's documents.
    ''' </summary>
    Public ReadOnly Property IsScannedDocumentListButtonEnabled() As Boolean
        Get

            Return (m_StateAccYearEndConversion IsNot Nothing AndAlso
                    m_StateAccYearEndConversion.ScannedDocuments IsNot Nothing) AndAlso (m_StateAccYearEndConversion.ScannedDocuments.Count > 0)
        End Get
    End Property

#End Region

#Region "Properties"
    Private m_ToTalGrantAmount As Decimal
    Private m_StandardBackSpend As Decimal
    Private m_ExceptionAmount As Decimal
    Private m_ConversionAmount As Decimal
    Private m_ObligationAmount As Decimal
    Private m_IsPriorApprovalReceived As Boolean
    Private m_ReportOnFNS As Boolean

    Public ReadOnly Property StandardBSHeader() As String
        Get

            ' Header text shows the configured percentage, e.g. a StandardPercentage of 10 gives
            ' "Standard Back Spend (10%)".
            Return "Standard Back Spend (" & SystemConfiguration.Current.StandardPercentage & "%)"
        End Get
    End Property

    Public ReadOnly Property ExceptionBSHeader() As String
        Get
            Return "Exception Back Spend Amount (" & SystemConfiguration.Current.ExceptionPercentage & "%)"
        End Get
    End Property

    Public Property IsPriorApprovalReceived() As Boolean
        Get
            Return m_IsPriorApprovalReceived
        End Get
        Set(ByVal value As Boolean)
            m_IsPriorApprovalReceived = value
            ' Prior approval raises the cap from the standard amount to the exception amount;
            ' Validate compares TotalSpendBackAmount against ConversionAmount.
            If (m_IsPriorApprovalReceived = True) Then
                Me.ConversionAmount = ExceptionAmount
            Else
                Me.ConversionAmount = StandardBackSpend
            End If

            ' TotalSpendBackAmount is re-raised and re-validated because its allowed maximum has
            ' just changed.
            RaisePropertyChanged("IsPriorApprovalReceived", "TotalSpendBackAmount")
            Validate("TotalSpendBackAmount")
        End Set
    End Property

    Public Property TotalSpendBackAmount() As Decimal
        Get
            Return m_TotalSpendBackAmount
        End Get
        Set(ByVal value As Decimal)
            ' The page is marked dirty only when the value actually changes, so reassigning the
            ' same amount in CheckPreSaveValidation leaves it clean.
            If m_TotalSpendBackAmount <> value Then
                Me.PageIsDirty = True
            End If
            m_TotalSpendBackAmount = value
            ' The remainder is recomputed on every change, e.g. obligation 1200 and back spend 300
            ' give 900.
            RemainingObligationAmount = ObligationAmount - m_TotalSpendBackAmount
            RaisePropertyChanged("TotalSpendBackAmount", "RemainingObligationAmount")
            Validate("TotalSpendBackAmount")
            Validate("SavedSpendBackAmount")
        End Set
    End Property

    Public Property ObligationAmount() As Decimal
        Get
            Return m_ObligationAmount
        End Get
        Set(ByVal value As Decimal)
            m_ObligationAmount = value
            RaisePropertyChanged("ObligationAmount")
            ' BackSpendPossible is derived from the obligation, so it is raised here to refresh
            ' the save command's enabled state.
            RaisePropertyChanged("BackSpendPossible")
            Validate("ObligationAmount")
        End Set
    End Property

    Public Property ToTalGrantAmount() As Decimal
        Get
            Return m_ToTalGrantAmount
        End Get
        Set(ByVal value As Decimal)
            m_ToTalGrantAmount = value
            RaisePropertyChanged("ToTalGrantAmount")
            Validate("ToTalGrantAmount")
        End Set
    End Property


    Public Property StandardBackSpend() As Decimal
        Get
            Return m_StandardBackSpend
        End Get
        Set(ByVal value As Decimal)
            m_StandardBackSpend = value
            RaisePropertyChanged("StandardBackSpend")
        End Set
    End Property

    Public Property ExceptionAmount() As Decimal
        Get
            Return m_ExceptionAmount
        End Get
        Set(ByVal value As Decimal)
            m_ExceptionAmount = value
            RaisePropertyChanged("ExceptionAmount")
        End Set
    End Property

    Public Property ConversionAmount() As Decimal
        Get
            Return m_ConversionAmount
        End Get
        Set(ByVal value As Decimal)
            m_ConversionAmount = value
            RaisePropertyChanged("ConversionAmount")
        End Set
    End Property

    ''' <summary>
    ''' Positive obligation is the condition for OnSaveCommand to be executable.
    ''' </summary>
    Public ReadOnly Property BackSpendPossible() As Boolean
        Get
            Return m_ObligationAmount > 0
        End Get
    End Property

    Private m_FundSelector As FundSelector = Nothing
    Public Property FundSelector() As FundSelector
        Get
            Return m_FundSelector
        End Get
        Set(ByVal value As FundSelector)
            m_FundSelector = value
        End Set
    End Property

    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Built lazily and then reused; OnFundselectorchanged clears the field so the next
            ' read builds a thread for the newly loaded record.
            If m_ThreadedCommentsVM Is Nothing Then
                ' A record with a positive comment thread ID opens that thread; otherwise an empty
                ' thread is started.
                If (m_StateAccYearEndConversion IsNot Nothing AndAlso (m_StateAccYearEndConversion.CommentThreadID > 0)) Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_StateAccYearEndConversion.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                ' Each instance gets its three handlers once, when it is created.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Private m_ShowPopup As Boolean

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property StateAccountingYearEndConversionID() As Integer

    Public Property RemainingObligationAmount As Decimal
        Get
            Return m_RemainingObligationAmount
        End Get
        Set(value As Decimal)
            m_RemainingObligationAmount = value
            ' The stored value is always recomputed from ObligationAmount and
            ' TotalSpendBackAmount, so the value passed in is overwritten.
            m_RemainingObligationAmount = ObligationAmount - TotalSpendBackAmount
            RaisePropertyChanged("RemainingObligationAmount")
        End Set
    End Property

    Private m_RemainingObligationAmount As Decimal

    Private m_MessageBoxVM As MessageBoxVM
#End Region

#Region "Commands"
    ''' <summary>
    ''' Each read returns a new command; saving is allowed only when the page is editable and there
    ''' is a positive obligation.
    ''' </summary>
    Public ReadOnly Property OnSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnSave, Function() Not PageIsReadOnly AndAlso BackSpendPossible)
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property

#Region " Scanning "

    Public ReadOnly Property ScanCommand As System.Windows.Input.ICommand
        Get
            ' Scanning is enabled only when the user has update access for the given permission
            ' code.
            Return New RelayCommand(AddressOf OnScan, Function(param) SecurityManager.HasUpdateAccess(50062, True))
        End Get
    End Property

    Public ReadOnly Property ViewScannedDocsCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnViewScannedDocs)
        End Get
    End Property
#End Region

#End Region

#Region " Scanning "

    Private Sub OnScan(ByVal param As Object)

        m_ScanningDialogsVM.AppPermissionCode = 50062
        ' Scanning before the first save creates an unsaved record with ID 0 to hold the
        ' documents; OnSave's second branch handles that case.
        If m_StateAccYearEndConversion Is Nothing Then m_StateAccYearEndConversion = New StateAccountingYearEndConversion
        ' Either save callback raises IsScannedDocumentListButtonEnabled so the list button
        ' reflects the new document count.
        m_ScanningDialogsVM.OpenScannerDialog(m_StateAccYearEndConversion.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)

    End Sub

    Private Sub OnViewScannedDocs(ByVal e As Object)

        m_ScanningDialogsVM.AppPermissionCode = 50062
        ' Relies on m_StateAccYearEndConversion being set, which
        ' IsScannedDocumentListButtonEnabled requires before reporting true.
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_StateAccYearEndConversion.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)

    End Sub

    Private Sub OnScannedDocumentListSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    Private Sub OnScannerSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

#End Region

    Private Sub Initialize()

        ' The prior state fiscal year is looked up from the calendar year in which the selected
        ' fiscal year ends.
        Dim PastFiscalYear As FiscalYear = FiscalYear.GetPriorFiscalYear(FundSelector.SelectedFiscalYear.EndDate.Year, YearTypeEnum.SFY)
        ObligationAmount = StateAccountingYearEndConversion.GetNetRemainingBalance(PastFiscalYear, AppUser.GetStateAgencyID, FundSelector.SelectedFundID)
        ' A positive net balance means nothing is owed, so the obligation is 0; a negative balance
        ' is flipped, e.g. -1200 becomes an obligation of 1200.
        If (ObligationAmount > 0) Then
            ObligationAmount = 0
        Else
            ObligationAmount = -ObligationAmount
        End If
        ' Grant amount for the user's agency, selected fund and selected fiscal year; both
        ' percentage amounts below are derived from it.
        ToTalGrantAmount = GrantAllocation.GetFundAmountByFiscalYear(AppUser.GetStateAgencyID(), FundSelector.SelectedFundID, FundSelector.SelectedFiscalYear.ID)
        ' e.g. a grant of 100000 with StandardPercentage 10 gives a standard back spend of 10000.
        StandardBackSpend = ToTalGrantAmount * (SystemConfiguration.Current.StandardPercentage / 100)
        ExceptionAmount = ToTalGrantAmount * (SystemConfiguration.Current.ExceptionPercentage / 100)

        ' Loads any back spend already saved for this fund and year; Nothing means none exists
        ' yet.
        m_StateAccYearEndConversion = StateAccountingYearEndConversion.GetYearEndConversionforBackSpend(FundSelector.SelectedFiscalYear, FundSelector.SelectedFundID)

        If m_StateAccYearEndConversion IsNot Nothing Then

            ' Set through the field so loading does not mark the page dirty or run validation.
            m_TotalSpendBackAmount = m_StateAccYearEndConversion.CalculatedAmount
            ' The saved amount is added back to the obligation, e.g. computed obligation 900 plus
            ' saved 300 gives 1200, so the remaining amount shown is 900 again. The approval
            ' choice that follows sets ConversionAmount, so it must come after the standard and
            ' exception amounts are computed above.
            ObligationAmount = ObligationAmount + m_TotalSpendBackAmount

            ' Select which button (prior approval received or not) is selected.
            ' (If total spend back amount is at or above the standard percentage on load - assume that we have selected prior approval received.)
            IsPriorApprovalReceived = If(TotalSpendBackAmount < StandardBackSpend, 0, 1)
        Else

            ' Nothing assigned to a Decimal is 0, so a fund with no saved back spend starts at
            ' zero.
            m_TotalSpendBackAmount = Nothing
            IsPriorApprovalReceived = False
        End If

        RemainingObligationAmount = ObligationAmount - TotalSpendBackAmount

        ' Raised together because several of these values were set through fields or changed
        ' indirectly during loading.
        RaisePropertyChanged("ConversionAmount", "TotalSpendBackAmount", "RemainingObligationAmount", "ThreadedCommentsVM")

        HelpLink = Help.Perform_a_Back_Spend

    End Sub

    Private Sub OnFundselectorchanged()
        ' The page is cleaned before reloading, so switching funds does not carry dirty state or
        ' errors from the previous fund.
        Me.PageIsDirty = False
        ClearAllValidationErrors()
        m_ThreadedCommentsVM = Nothing

        'Clearing the textbox value at page load
        ObligationAmount = 0
        m_TotalSpendBackAmount = Nothing
        RemainingObligationAmount = 0
        IsPriorApprovalReceived = False

        Initialize()
    End Sub

    ''' <summary>
    ''' Any dirty change in the comment thread marks the whole page dirty.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then

            If (m_ThreadedCommentsVM.PageIsDirty) Then
                Me.PageIsDirty = True
            End If

        End If

    End Sub

    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' Reading this builds ThreadedCommentsVM if needed, and the page counts as dirty when
            ' either the page or the comment thread has unsaved changes.
            Return MyBase.PageIsDirty OrElse ThreadedCommentsVM.PageIsDirty
        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

    Public Sub OnSave(ByVal e As Object)
        ' Forces validation of fields the user never edited, so IsValid reflects all rules before
        ' anything is written.
        CheckPreSaveValidation()
        If Me.IsValid Then
            Me.PageIsDirty = False
            IsValidationErrorSummaryVisible = False
            ' Three paths: no record yet (insert), an unsaved record holding scanned documents (ID
            ' 0, insert with documents), or an existing record (update).
            If m_StateAccYearEndConversion Is Nothing Then

                Dim BackSpendHelper As New SpendForwardOrBackSpendHelperClass

                ' This is the initial save.
                ThreadedCommentsVM.SaveCommentThread(False)
                ' The comment thread is saved first so its ID can be stored with the new back
                ' spend.
                With BackSpendHelper
                    .totalBackSpendAmount = TotalSpendBackAmount
                    .FiscalYear = FundSelector.SelectedFiscalYear
                    .CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    .ReportonFNS = False
                    .StateAgencyID = AppUser.GetStateAgencyID
                    .IsBackSpend = True
                    .FundID = FundSelector.SelectedFundID
                End With

                StateAccountingYearEndConversionID = StateAccountingYearEndConversion.SaveBackSpend(BackSpendHelper)


            ElseIf (m_StateAccYearEndConversion IsNot Nothing AndAlso (m_StateAccYearEndConversion.ID = 0)) Then
                ' Same insert as the first branch, plus the scanned documents gathered by OnScan
                ' before the first save.
                Dim BackSpendHelper As New SpendForwardOrBackSpendHelperClass

                ' This is the initial save.
                ThreadedCommentsVM.SaveCommentThread(False)
                With BackSpendHelper
                    .totalBackSpendAmount = TotalSpendBackAmount
                    .FiscalYear = FundSelector.SelectedFiscalYear
                    .CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    .ReportonFNS = False
                    .StateAgencyID = AppUser.GetStateAgencyID
                    .IsBackSpend = True
                    .FundID = FundSelector.SelectedFundID
                    .ScannedDocuments = m_StateAccYearEndConversion.ScannedDocuments
                End With
                ' Files are stored before the back spend insert that refers to them.
                FileService.Current.SaveFiles(Of YearEndConversionToScannedDocument)(m_StateAccYearEndConversion.ScannedDocuments)
                StateAccountingYearEndConversionID = StateAccountingYearEndConversion.SaveBackSpend(BackSpendHelper)


            Else

                ' The existing pair of accounting transactions is updated in place: the source
                ' gets the negated amount and the destination the positive amount, e.g. 300
                ' becomes -300 and 300.
                Dim sat1 As StateAccountingTransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion.StateAccountingTransactionFromID)

                With sat1
                    .TransactionAmount = -1 * TotalSpendBackAmount

                    If TormevoDate.Today < FundSelector.SelectedFiscalYear.StartDate Then
                        .TransactionDateTime = FundSelector.SelectedFiscalYear.StartDate
                    ElseIf TormevoDate.Today > FundSelector.SelectedFiscalYear.EndDate Then
                        .TransactionDateTime = FundSelector.SelectedFiscalYear.EndDate
                    Else
                        .TransactionDateTime = TormevoDate.Today
                    End If

                    ' Set date/time based on created date in cases of adding spend forwards/back spends for a prior period
                    .TransactionDateTime = TormevoDate.Today
                End With
                sat1.SaveTransaction()

                ' The destination transaction takes the same amount with a positive sign,
                ' balancing the source entry.
                Dim sat2 As StateAccountingTransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion.StateAccountingTransactionToID)

                With sat2
                    .TransactionAmount = TotalSpendBackAmount
                End With
                sat2.SaveTransaction()

                ' The conversion record keeps the new amount and who changed it and when.
                With m_StateAccYearEndConversion
                    .CalculatedAmount = TotalSpendBackAmount
                    .ConversionByAppUserID = AppUser.LoggedInUser.ID
                    .ConversionDateTime = TormevoDateTime.Now
                    .IsBackSpend = True
                End With

                ' The comment thread is saved only when edited, and its ID is stored only if that
                ' save succeeds.
                If ThreadedCommentsVM.PageIsDirty Then
                    If ThreadedCommentsVM.SaveCommentThread(False) Then
                        m_StateAccYearEndConversion.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                    End If
                End If

                ' Documents are saved before the record update that lists them.
                FileService.Current.SaveFiles(Of YearEndConversionToScannedDocument)(m_StateAccYearEndConversion.ScannedDocuments)
                StateAccountingYearEndConversion.UpdateStateAccYearEndConversion(m_StateAccYearEndConversion)

            End If
            ' The saved record is reloaded, so a second save updates it instead of inserting again.
            m_StateAccYearEndConversion = StateAccountingYearEndConversion.GetYearEndConversionforBackSpend(FundSelector.SelectedFiscalYear, FundSelector.SelectedFundID)
            ' Recomputed after saving so the displayed remainder matches the saved amount.
            RemainingObligationAmount = ObligationAmount - TotalSpendBackAmount
            Me.PostStatusMessage(String.Format(StringTable.Finance.SpendForwardAndBackSpendMessages.InformationalMessages.BackSpendSaveSuccess, FundSelector.SelectedFiscalYear.Description), StatusMessageTypeEnum.Informational)

        Else
            ' On failed validation nothing is saved and the error summary is shown.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Public Sub OnCancel(ByVal e As Object)
        ' Cancel publishes a navigate-back event; unsaved values are not written.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Reassigning a field through its own setter runs that setter's Validate call, for each
        ' property not yet validated.
        If Not Me.HasBeenValidated("ObligationAmount") Then
            Me.ObligationAmount = m_ObligationAmount
        End If
        If Not Me.HasBeenValidated("ToTalGrantAmount") Then
            Me.ToTalGrantAmount = m_ToTalGrantAmount
        End If
        If Not Me.HasBeenValidated("TotalSpendBackAmount") Then
            Me.TotalSpendBackAmount = m_TotalSpendBackAmount
        End If
        ' SavedSpendBackAmount has no property of its own; re-running the TotalSpendBackAmount
        ' setter validates both names.
        If Not Me.HasBeenValidated("SavedSpendBackAmount") Then
            Me.TotalSpendBackAmount = m_TotalSpendBackAmount
        End If
    End Sub

    Public Sub Validate(ByVal propertyName As String)
        ' Existing errors for this property are cleared first, so each call reflects only the
        ' current values.
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "TotalSpendBackAmount") Then
            ' Amount rules apply only when there is something to back spend; exceeding the
            ' obligation is reported before exceeding the cap, e.g. obligation 1000, cap 800: 1200
            ' fails the first, 900 fails the second.
            If (ObligationAmount > 0) Then
                If (TotalSpendBackAmount > ObligationAmount) Then
                    AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.ObligationAmount, MessageType.Erratum)
                ElseIf (TotalSpendBackAmount > ConversionAmount) Then
                    AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.ConversionAmount, MessageType.Erratum)
                End If

            End If
        ElseIf String.Equals(propertyName, "ObligationAmount") Then
            ' A zero obligation is an error, so a fund with no debt cannot pass validation.
            If (ObligationAmount = 0) Then
                AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.ZeroObligationAmount, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "ToTalGrantAmount") Then
            ' A zero grant amount is an error only when there is a positive obligation.
            If (ObligationAmount > 0) Then
                If (ToTalGrantAmount = 0) Then
                    AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.ZeroGrantAmount, MessageType.Erratum)
                End If
            End If
        ElseIf String.Equals(propertyName, "SavedSpendBackAmount") Then
            ' Only negative amounts fail this check; zero passes.
            If (TotalSpendBackAmount < 0) Then
                AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.BackSpendZeroAmount, MessageType.Erratum)
            End If
        End If
    End Sub

#Region " Added for Year End Conversion "

    ''' <summary>
    ''' Holds the back spend amount; loading and fund changes set it directly to avoid the setter's
    ''' dirty marking.
    ''' </summary>
    Private m_TotalSpendBackAmount As Decimal
    ''' <summary>
    ''' The loaded or pending conversion record; Nothing until a back spend is saved or a scan
    ''' creates one, and it decides which OnSave branch runs.
    ''' </summary>
    Private m_StateAccYearEndConversion As StateAccountingYearEndConversion

#End Region

End Class
