Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

''' <summary>
''' Enters a new other-income transaction of the signed-in agency (New()) or edits the one picked on
''' SearchOtherIncome (New(TransactionHelper)): its name, amount, planned date, alert date and chart
''' row (LevelInfoID). Save stores it as an income pre-transaction of the agency; Delete removes a
''' stored one; both go back to the search.
''' </summary>
Public Class ManageOtherIncome
    Inherits ViewModelBase

    ''' <summary>
    ''' The transaction being entered or edited. Every property reads and writes it directly, and
    ''' Save and Delete act on it, so edits reach the same object that the search helper handed
    ''' over.
    ''' </summary>
    Private ReadOnly m_PreTransaction As StateAccountingPreTransaction

    Public Sub New()
        ' A new entry starts as a manually entered income planned for today, with ID 0 until it is
        ' saved.
        m_PreTransaction = New StateAccountingPreTransaction With {
            .AccountingPreTransactionCategoryID = StateAccountingPreTransaction.AccountingPreTransactionCategory.Income,
            .StartDate = TormevoDate.Today.Date,
            .IsManuallyEntered = True}
        ' The local agency wins: when both agencies are selected, only LocalAgencyID is set, and
        ' when neither is selected, neither ID is set.
        If AppUser.SelectedLocalAgency IsNot Nothing Then
            m_PreTransaction.LocalAgencyID = AppUser.SelectedLocalAgency.ID
        ElseIf AppUser.SelectedStateAgency IsNot Nothing Then
            m_PreTransaction.StateAgencyID = AppUser.SelectedStateAgency.ID
        End If
    End Sub

    Public Sub New(ByVal Transaction As SearchOtherIncome.TransactionHelper)
        m_PreTransaction = Transaction.Pretransaction
    End Sub

    Public ReadOnly Property IsNew As Boolean
        Get
            ' ID 0 marks a transaction that has not been stored yet. DeleteCommand relies on this
            ' so that an unsaved entry cannot be deleted.
            Return m_PreTransaction.ID = 0
        End Get
    End Property

    Public Property Name As String
        Get
            Return m_PreTransaction.Name
        End Get
        Set(value As String)
            m_PreTransaction.Name = value
            ' Old errors are cleared before the check, so a corrected value drops its message. A
            ' blank or whitespace-only name such as "  " is treated as missing.
            ClearValidationErrors("Name")
            If String.IsNullOrWhiteSpace(value) Then AddValidationError("Name", "Name is required.", MessageType.Erratum)
            ' Every setter marks the page dirty. This feeds SaveCommand's check, and
            ' NavigationManager uses it to ask about saving before the page is left.
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Amount As Decimal
        Get
            Return m_PreTransaction.Amount
        End Get
        Set(value As Decimal)
            m_PreTransaction.Amount = value
            ClearValidationErrors("Amount")
            ' Zero and negative amounts are errors, e.g. 0 or -5, while 0.01 passes.
            If value <= 0 Then AddValidationError("Amount", "Amount must be greater than zero.", MessageType.Erratum)
            PageIsDirty = True
            RaisePropertyChanged("Amount")
        End Set
    End Property

    Public Property DatePlanned As Date
        Get
            Return m_PreTransaction.StartDate
        End Get
        Set(value As Date)
            m_PreTransaction.StartDate = value
            PageIsDirty = True
            RaisePropertyChanged("DatePlanned")
        End Set
    End Property

    Public Property AlertDate As Date?
        Get
            Return m_PreTransaction.AlertDate
        End Get
        Set(value As Date?)
            m_PreTransaction.AlertDate = value
            PageIsDirty = True
            RaisePropertyChanged("AlertDate")
        End Set
    End Property

    Public Property LevelInfoID As Integer
        Get
            Return m_PreTransaction.LevelInfoID
        End Get
        Set(value As Integer)
            m_PreTransaction.LevelInfoID = value
            PageIsDirty = True
            RaisePropertyChanged("LevelInfoID")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' The save button's state comes from the security manager, with PageIsDirty as the
            ' second argument. Delete passes True instead and also needs a stored transaction.
            Return New RelayCommand(Sub(x) OnSave(), Function(x) CurrentApplication.SecurityManager.HasUpdateAccess(CurrentApplication.FunctionTypes.ManageOtherIncome, PageIsDirty))
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return New RelayCommand(Sub(x) OnDelete(), Function(x) Not IsNew AndAlso CurrentApplication.SecurityManager.HasUpdateAccess(CurrentApplication.FunctionTypes.ManageOtherIncome, True))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(x) GoBack())
        End Get
    End Property

    ''' <summary>Stores the transaction when its name is given and its amount is above zero.</summary>
    Private Sub OnSave()
        ' Assigning each value to itself runs its setter's validation. An untouched new entry,
        ' with an empty name and amount 0, therefore gets both errors before the check below.
        Name = m_PreTransaction.Name
        Amount = m_PreTransaction.Amount
        If HasError("Name") OrElse HasError("Amount") Then Return
        ' The dirty flag is cleared after storing, so the page no longer counts as having unsaved
        ' edits when it is left.
        m_PreTransaction.Save()
        PageIsDirty = False
        GoBack()
    End Sub

    Private Sub OnDelete()
        ' The screen goes back only when Delete reports success; otherwise it stays on the
        ' transaction.
        If m_PreTransaction.Delete() Then GoBack()
    End Sub

    Private Sub GoBack()
        ' Asks for a back navigation through the event aggregator, with no payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

End Class
