Imports Tormevo.Model
Imports Tormevo.Model.CurrentApplication

''' <summary>
''' Searches card and food-instrument journal transactions for one clinic, or for all of the
''' user's clinics, within a date range. It also shows details for the selected row.
''' </summary>
Public Class SearchEBTTransactionsByClinic
    Inherits ViewModelBase

#Region "Initialization"

    Public Sub New()
        ' The default range is the last seven days. StartDate is set first so that EndDate's
        ' validation in its setter compares against it. Both setters drop the time of day.
        StartDate = TormevoDateTime.AddDays(-7)
        EndDate = TormevoDateTime.Now
        Initialize()
    End Sub

    Private Sub Initialize()
        ' An "ALL" entry with ID 0 is inserted at the head of the user's clinic list and
        ' selected by default. A search with it passes ID 0 as the clinic.
        m_ClinicList = AppUser.LoggedInUser.Clinics
        ' inserting ALL clinic option 
        m_ClinicList.Insert(0, New Tormevo.Model.Clinic() With {.ID = 0, .ClinicName = "ALL"})
        SelectedClinicValue = ClinicList.Where(Function(x) x.ClinicName = "ALL").FirstOrDefault
        HelpLink = Help.Search_EBT_Transactions_by_Clinic

    End Sub

#End Region

#Region " Data "

    Private m_StartDate As Date?
    Private m_EndDate As Date?
    Private m_SelectedActivityItem As JournalTransactionHistory
    Private m_ClinicList As IList(Of Tormevo.Model.Clinic)
    Private m_EBTCardJournalTransaction As EBTCardJournalTransaction
    Private m_IsEBTCard As Boolean
    Private m_IsCardDeactivated As Boolean
    Private m_SelectedClinicValue As Tormevo.Model.Clinic
    Private m_EBTTransactionCardDeactivationDetail As EBTTransactionCardDeactivationDetail
    Private m_FoodInstrumentJournalTransaction As FoodInstrumentJournalTransaction
    Private m_IsFoodInstrument As Boolean
    Private m_EBTJournalTransactionHistory As New List(Of Tormevo.Model.JournalTransactionHistory)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or Sets the selected Activity item from the search result grid.
    ''' </summary>
    ''' <value>JournalTransactionHistory</value>
    ''' <Returns>Selected Activity item</Returns>
    Public Property SelectedActivityItem As JournalTransactionHistory
        Get
            Return m_SelectedActivityItem
        End Get
        Set(ByVal value As JournalTransactionHistory)
            ' Setting the selection rebuilds the detail objects before PropertyChanged is
            ' raised.
            m_SelectedActivityItem = value
            GetSelectedActivityDetails()
            RaisePropertyChanged("SelectedActivityItem")
        End Set
    End Property

    ''' <summary>
    ''' Gets the list of Clinics.
    ''' </summary>
    ''' <Returns>Clinic List</Returns>
    Public ReadOnly Property ClinicList As IList(Of Tormevo.Model.Clinic)
        Get
            Return m_ClinicList
        End Get
    End Property

    ''' <summary>
    ''' Gets or Sets the StartDate.
    ''' </summary>
    ''' <value>Date?</value>
    ''' <Returns>Date?</Returns>
    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Date?)
            ' Nothing is stored as Date.MinValue, so after any set this property never returns
            ' Nothing. A value of 3:45 PM on a given day is stored as midnight of that day.
            m_StartDate = If(value IsNot Nothing, CDate(value).Date, Date.MinValue)
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the EndDate.
    ''' </summary>
    ''' <value>Date?</value>
    ''' <Returns>Date?</Returns>
    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As Date?)
            ' Only the EndDate setter validates the range. Changing StartDate alone does not
            ' re-check it.
            m_EndDate = If(value IsNot Nothing, CDate(value).Date, Date.MinValue)
            Validate("EndDate")
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the Selected Clinic Value
    ''' </summary>
    ''' <value>Clinic</value>
    ''' <Returns>Clinic Value</Returns>
    Public Property SelectedClinicValue As Tormevo.Model.Clinic
        Get
            Return m_SelectedClinicValue
        End Get
        Set(ByVal value As Tormevo.Model.Clinic)
            m_SelectedClinicValue = value
            RaisePropertyChanged("SelectedClinicValue")
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the EBT Transaction History.
    ''' </summary>
    ''' <value>List(of JournalTransactionHistory)</value>
    ''' <Returns>List(of JournalTransactionHistory)</Returns>
    Public Property EBTJournalTransactionHistory As List(Of Tormevo.Model.JournalTransactionHistory)
        Get
            Return m_EBTJournalTransactionHistory
        End Get
        Set(ByVal value As List(Of Tormevo.Model.JournalTransactionHistory))
            m_EBTJournalTransactionHistory = value
            RaisePropertyChanged("EBTJournalTransactionHistory")
        End Set
    End Property

    ''' <summary>
    ''' Gets the EBTCardJournalTransaction.
    ''' </summary>
    ''' <value>EBTCardJournalTransaction</value>
    ''' <Returns>EBTCardJournalTransaction</Returns>
    Public ReadOnly Property EBTCardJournalTransaction() As EBTCardJournalTransaction
        Get
            Return m_EBTCardJournalTransaction
        End Get
    End Property

    ''' <summary>
    ''' Gets the FoodInstrumentJournalTransaction.
    ''' </summary>
    ''' <value>FoodInstrumentJournalTransaction</value>
    ''' <Returns>FoodInstrumentJournalTransaction</Returns>
    Public ReadOnly Property FoodInstrumentJournalTransaction() As FoodInstrumentJournalTransaction
        Get
            Return m_FoodInstrumentJournalTransaction
        End Get
    End Property

    ''' <summary>
    ''' Gets the IsEBTCard.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <Returns>Boolean</Returns>
    Public ReadOnly Property IsEBTCard As Boolean
        Get
            Return m_IsEBTCard
        End Get
    End Property

    ''' <summary>
    ''' Gets the EBTTransactionCardDeactivationDetail.
    ''' </summary>
    ''' <value>EBTTransactionCardDeactivationDetail</value>
    ''' <Returns>EBTTransactionCardDeactivationDetail</Returns>
    Public ReadOnly Property EBTTransactionCardDeactivationDetail() As EBTTransactionCardDeactivationDetail
        Get
            Return m_EBTTransactionCardDeactivationDetail
        End Get
    End Property

    ''' <summary>
    ''' Gets the IsCardDeactivated.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <Returns>Boolean</Returns>
    Public ReadOnly Property IsCardDeactivated As Boolean
        Get
            Return m_IsCardDeactivated
        End Get
    End Property

    ''' <summary>
    ''' Gets the IsFoodInstrument.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <Returns>Boolean</Returns>
    Public ReadOnly Property IsFoodInstrument As Boolean
        Get
            Return m_IsFoodInstrument
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs through StartAsynchronousTasks. The first row is selected automatically so its
    ''' details appear. IsPageLoading is reset at the end so the busy state set in OnSearch
    ''' clears.
    ''' </summary>
    Private Sub DisplayTransactions(ByVal e As Object)
        EBTJournalTransactionHistory = EBTRedemptionTransaction.GetAllEBTTransactionDetailsForClinicView(StartDate, EndDate, SelectedClinicValue.ID)
        If EBTJournalTransactionHistory.Any Then
            SelectedActivityItem = EBTJournalTransactionHistory.First()
        Else
            PostStatusMessage(StringTable.EBT.InformationMessages.NoResultFound)
        End If
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Executes command to search the search EBT Transactions By Clinic.
    ''' </summary>
    ''' <param name="e"></param>
    Private Sub OnSearch(ByVal e As Object)
        ' Brings the EndDate range check up to date, so IsValid reflects the current dates
        ' before the search starts.
        CheckPreSaveValidation()

        If Me.IsValid Then
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            IsPageLoading = True
            Me.StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)(AddressOf DisplayTransactions, e))
        Else
            Me.IsValidationErrorSummaryVisible = True
            IsPageLoading = False
        End If
    End Sub

    ''' <summary>
    ''' Gets the selected Activity type from the search result grid.
    ''' </summary>
    Private Sub GetSelectedActivityDetails()
        ' Each known activity type sets exactly one of the three flags and builds its detail
        ' object. An unknown type leaves the previous flags and details unchanged.
        If Me.SelectedActivityItem IsNot Nothing AndAlso EBTJournalTransactionHistory.Count > 0 Then
            Select Case SelectedActivityItem.ActivityTypeID
                Case JournalActivityTypes.EBT
                    m_EBTCardJournalTransaction = New EBTCardJournalTransaction(SelectedActivityItem)
                    m_IsEBTCard = True
                    m_IsCardDeactivated = False
                    m_IsFoodInstrument = False
                    RaisePropertyChanged("EBTCardJournalTransaction")
                Case JournalActivityTypes.EBTCardDeactivation
                    m_EBTTransactionCardDeactivationDetail = New EBTTransactionCardDeactivationDetail(SelectedActivityItem)
                    m_IsCardDeactivated = True
                    m_IsEBTCard = False
                    m_IsFoodInstrument = False
                    RaisePropertyChanged("EBTTransactionCardDeactivationDetail")
                Case JournalActivityTypes.FoodInstrument
                    m_FoodInstrumentJournalTransaction = New FoodInstrumentJournalTransaction(SelectedActivityItem)
                    m_IsCardDeactivated = False
                    m_IsEBTCard = False
                    m_IsFoodInstrument = True
                    RaisePropertyChanged("FoodInstrumentJournalTransaction")
            End Select
        End If
        ' Raised on every call, including when nothing is selected, so the view re-reads the
        ' flags either way.
        RaisePropertyChanged("IsFoodInstrument", "IsEBTCard", "IsCardDeactivated")
    End Sub
#End Region

#Region "Commands And Validation"

    ''' <summary>
    ''' Gets the Command to search the EBT Transactions.
    ''' </summary>
    ''' <value>Command to search transactions</value>
    ''' <Returns>Command</Returns>
    Public ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
        Get
            ' Search is unavailable while the page is read-only.
            Return New RelayCommand(AddressOf OnSearch, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Gets the Command to cancel the Edit.
    ''' </summary>
    ''' <value>Command to Cancel</value>
    ''' <Returns>Command</Returns>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' If EndDate has not been validated yet, assigning it to itself runs the setter and so
    ''' Validate("EndDate"). A stored Nothing becomes Date.MinValue here.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        'Do a DateCheck only when  the End Date has a valid date. This will avoid double-error message when the "Bad Date"
        'is in the End Date box and a field error is displayed.
        If Not Me.HasBeenValidated("EndDate") Then
            Me.EndDate = Me.m_EndDate
        End If

    End Sub

    Private Sub Validate(ByVal PropertyName As String)
        Me.ClearValidationErrors(PropertyName)

        'Specific validation errors
        Select Case PropertyName

            Case "EndDate"

                ' Compares only when both dates exist. An EndDate of Date.MinValue lies before
                ' any real StartDate and produces the range error.
                If Me.StartDate.HasValue AndAlso Me.EndDate.HasValue Then
                    If Me.EndDate.Value < Me.StartDate.Value Then
                        Me.AddValidationError(PropertyName, StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                    End If
                End If

        End Select
    End Sub

#End Region

#Region "Command & Event Handlers"

    ''' <summary>
    ''' Handles when "Cancel" Button has been clicked
    ''' </summary>
    ''' <param name="value"></param>
    Private Sub OnCancel(ByVal value As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

End Class

''' <summary>
''' Detail view model for a card deactivation row. Only the reason text is copied, at
''' construction.
''' </summary>
Public Class EBTTransactionCardDeactivationDetail
    Inherits ViewModelBase

    Public Sub New(ByVal CardDeactivationDetail As JournalTransactionHistory)
        Initialize(CardDeactivationDetail)
    End Sub

    Private Sub Initialize(ByVal CardDeactivationDetail As Tormevo.Model.JournalTransactionHistory)
        DeactivateReason = CardDeactivationDetail.DeactivateReason
    End Sub

    Public Property DeactivateReason() As String

End Class
