' Drives an income screening calculator that owns one new IncomeContact model and keeps it in step
' with an observable list of IncomeDetailVM rows. Adding, removing or replacing rows adds or
' removes the matching IncomeDetail on the contact. Each added row's PropertyChanged is hooked, so
' edits inside a row also trigger a refresh. On every refresh the total frequency wrapper is
' rebuilt from the contact, and change notices go out for all derived totals, eligibility and
' label texts. Family size is validated on set and written to the same model, so eligibility reads
' reflect the contact's current state.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events


''' <summary>
''' Represents a view model for the income section of a clinic contact.
''' </summary>
Public Class IncomeCalculator
    Inherits ViewModelBase

#Region "   Private Fields"

    ''' <summary>
    ''' The model that every property reads from; it is created in the constructor and no shown code
    ''' reassigns it.
    ''' </summary>
    Private m_IncomeContact As IncomeContact
    ''' <summary>
    ''' Starts as the configured frequency with ID 1 and is rebuilt from the contact's own frequency
    ''' after each row change or row edit.
    ''' </summary>
    Private m_TotalIncomeFrequency As TotalIncomeFrequencyVM
    Private m_IncomeDetailsVM As ObservableCollection(Of IncomeDetailVM)
    Private m_IsEligibilityResultVisible As Boolean
    Private m_ShowPopup As Boolean

#End Region

#Region "   Events"
    ''' <summary>
    ''' Raised whenever ShowPopup is set to False, including when it was already False.
    ''' </summary>
    Public Event PopupClosed()
#End Region

#Region "  Public Properties"

    Public ReadOnly Property IncomeContact As IncomeContact
        Get
            Return m_IncomeContact
        End Get
    End Property
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            If Not m_ShowPopup Then
                RaiseEvent PopupClosed()
            End If
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property ContactDate As Date
        Get
            Return m_IncomeContact.ContactDate
        End Get
    End Property

    Public ReadOnly Property TodayDate As Date
        Get
            Return TormevoDate.Today.Date
        End Get
    End Property
    ''' <summary>
    ''' A zero or negative count on the model reads as Nothing, so the input shows empty. Nothing
    ''' written back is stored as 0. For example, setting Nothing stores 0, which fails validation
    ''' because it is below 1, and reads back as Nothing. Out-of-range values are still written to
    ''' the model; the setter only records a validation error.
    ''' </summary>
    Public Property FamilyCount As Integer?
        Get
            Dim count As Integer?

            If m_IncomeContact.FamilyCount > 0 Then
                count = New Integer?(m_IncomeContact.FamilyCount)
            Else
                count = New Integer?()
            End If
            Return count
        End Get
        Set(value As Integer?)
            If value Is Nothing Then
                value = 0
            End If
            ValidateTotalFamilySize("FamilyCount", value.Value)

            If (value.Value <> m_IncomeContact.FamilyCount) Then
                m_IncomeContact.FamilyCount = value.Value
            End If

            ' Maximum income and eligibility depend on family size, so all of them are re-notified
            ' even when the value did not change.
            RaisePropertyChanged("FamilyCount", "MaxIncomeText", "TotalIncomeComparisonFrequencyText", "IncomeEligibleAmount", "IsEligible", "EligibilityResult")
        End Set
    End Property

    Public ReadOnly Property IncomeEligibleAmount As Decimal?
        Get
            Return m_IncomeContact.IncomeEligibleAmount
        End Get
    End Property

    Public ReadOnly Property TotalIncomeFrequency As TotalIncomeFrequencyVM
        Get
            Return m_TotalIncomeFrequency
        End Get
    End Property

    Public ReadOnly Property TotalIncome As Decimal
        Get
            Return m_IncomeContact.TotalIncome.Value
        End Get
    End Property

    Public Property IncomeDetailsVM As ObservableCollection(Of IncomeDetailVM)
        Get
            Return m_IncomeDetailsVM
        End Get

        Set(value As ObservableCollection(Of IncomeDetailVM))
            m_IncomeDetailsVM = value
        End Set
    End Property

    Public ReadOnly Property IsEligible As Boolean
        Get
            Return m_IncomeContact.IsIncomeEligible.Value
        End Get
    End Property
    Public Property IsEligibilityResultVisible As Boolean
        Get
            Return m_IsEligibilityResultVisible
        End Get
        Set(value As Boolean)
            m_IsEligibilityResultVisible = value
            RaisePropertyChanged("IsEligibilityResultVisible")
        End Set
    End Property

    ''' <summary>
    ''' Reading this text also sets IsEligibilityResultVisible. The result is shown when the contact
    ''' is eligible, or when it is not eligible and the total is positive. It is hidden when there
    ''' is no positive income total to judge.
    ''' </summary>
    Public ReadOnly Property EligibilityResult As String
        Get
            If IsEligible Then
                IsEligibilityResultVisible = True
                Return "Potentially eligible—income total appears to meet guidelines"
            ElseIf Not IsEligible AndAlso m_IncomeContact.TotalIncome > 0 Then
                IsEligibilityResultVisible = True
                Return "Potentially ineligible—income total appears to exceed guidelines"
            Else
                IsEligibilityResultVisible = False
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property MaxIncomeText As String
        Get
            ' For example, a family of 4 gives "Maximum <frequency name> Income for family of 4".
            ' With no family size, both label texts are empty.
            If FamilyCount.GetValueOrDefault() = 0 Then
                Return String.Empty
            End If
            Return "Maximum " + Me.TotalIncomeFrequency.Name.ToString() + " Income for family of " + FamilyCount.ToString()
        End Get
    End Property
    Public ReadOnly Property TotalIncomeComparisonFrequencyText As String
        Get
            If FamilyCount.GetValueOrDefault() = 0 Then
                Return String.Empty
            End If
            Return "Total " + Me.TotalIncomeFrequency.Name.ToString() + " Family Income"
        End Get
    End Property

    Public ReadOnly Property IncomeSources As IList(Of IncomeSource)
        Get
            Return ConfigurationVM.IncomeSources
        End Get
    End Property

    ''' <summary>
    ''' True when at least one row needs hours per week; false for an empty or missing collection.
    ''' </summary>
    Public ReadOnly Property DoesHoursPerWeekNeedsToBeCollectedForIncomeDetails As Boolean
        Get
            If IncomeDetailsVM IsNot Nothing AndAlso IncomeDetailsVM.Count > 0 Then
                Return IncomeDetailsVM.Any(Function(_ID) _ID.DoesHoursPerWeekNeedsToBeCollected = True)
            End If
            Return False
        End Get
    End Property
#End Region

#Region "Public Constructor"
    ''' <summary>
    ''' Each calculator starts a fresh contact stamped with the current time and the logged-in user.
    ''' The details must be initialised before any row is added, so that the collection handler
    ''' exists.
    ''' </summary>
    Public Sub New()
        m_IncomeContact = New IncomeContact()
        m_IncomeContact.ContactDate = TormevoDateTime.Now
        m_IncomeContact.ContactStaffAppUser = AppUser.LoggedInUser
        InitializeIncomeDetails()
        HelpLink = Help.Income_Screening_Calculator
    End Sub
#End Region

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            ' A new command is built on each read; it only calls OnCancel.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#Region " Private Methods "
    Private Sub InitializeIncomeDetails()
        ' Single throws unless exactly one configured frequency has ID 1.
        m_TotalIncomeFrequency = ConfigurationVM.TotalIncomeFrequencies.Single(Function(_TIF) _TIF.ID = 1)
        m_IncomeDetailsVM = New ObservableCollection(Of IncomeDetailVM)
        ' This handler is what links rows to the model, and it is attached only to the collection
        ' created here.
        AddHandler DirectCast(m_IncomeDetailsVM, INotifyCollectionChanged).CollectionChanged, AddressOf OnCollectionChanged

    End Sub

    Private Sub OnCollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        ' Remove and Replace detach the old IncomeDetail from the contact. Add and Replace attach
        ' the new one and subscribe to its edits.
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each IncomeItem In e.NewItems
                    OnIncomeItemAdded(CType(IncomeItem, IncomeDetailVM))
                Next
            Case NotifyCollectionChangedAction.Remove
                For Each IncomeItem In e.OldItems
                    m_IncomeContact.RemoveIncomeDetail(CType(IncomeItem, IncomeDetailVM).IncomeDetail)
                Next
            Case NotifyCollectionChangedAction.Replace
                For Each IncomeItem In e.NewItems
                    OnIncomeItemAdded(CType(IncomeItem, IncomeDetailVM))
                Next
                For Each IncomeItem In e.OldItems
                    m_IncomeContact.RemoveIncomeDetail(CType(IncomeItem, IncomeDetailVM).IncomeDetail)
                Next
            ' Move and Reset change no model details, but they still reach the refresh below; only
            ' other actions skip it.
            Case NotifyCollectionChangedAction.Move
            Case NotifyCollectionChangedAction.Reset
            Case Else
                Return
        End Select
        ' Rebuilding the wrapper picks up whatever frequency the contact reports after the change.
        m_TotalIncomeFrequency = New TotalIncomeFrequencyVM(m_IncomeContact.TotalIncomeFrequency)
        RaisePropertyChanged("TotalIncome", "TotalIncomeFrequency", "IsEligible", "EligibilityResult", "DoesHoursPerWeekNeedsToBeCollectedForIncomeDetails", "IncomeEligibleAmount",
                             "MaxIncomeText", "TotalIncomeComparisonFrequencyText")
    End Sub

    Private Sub OnIncomeItemAdded(ByVal incomeItem As IncomeDetailVM)
        AddHandler incomeItem.PropertyChanged, AddressOf OnDetailPropertyChanged
        m_IncomeContact.AddIncomeDetail(incomeItem.IncomeDetail)
    End Sub

    ''' <summary>
    ''' Any property change in any row, whatever its name, triggers the full refresh of totals and
    ''' eligibility.
    ''' </summary>
    Private Sub OnDetailPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        m_TotalIncomeFrequency = New TotalIncomeFrequencyVM(m_IncomeContact.TotalIncomeFrequency)
        RaisePropertyChanged("TotalIncome", "TotalIncomeFrequency", "IsEligible", "EligibilityResult", "DoesHoursPerWeekNeedsToBeCollectedForIncomeDetails", "IncomeEligibleAmount",
                             "MaxIncomeText", "TotalIncomeComparisonFrequencyText")
        PageIsDirty = False
    End Sub

    Private Sub ValidateTotalFamilySize(ByVal prop As String, ByVal value As Integer)
        ' Earlier errors are cleared first, so a corrected value removes the message. The accepted
        ' range is 1 to 99 inclusive.
        Me.ClearValidationErrors("FamilyCount")
        If value < 1 OrElse value > 99 Then
            AddValidationError(prop, StringTable.IncomeContact.ValidationErrorMessages.FamilySizeError, MessageType.Erratum)
        End If
    End Sub

    Private Sub OnCancel(ByVal param As Object)
        ' Navigates back first; closing the popup afterwards raises PopupClosed.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
        ShowPopup = False
    End Sub

#End Region

End Class
