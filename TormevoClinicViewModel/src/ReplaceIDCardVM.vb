' Collects a new card number and a deactivation reason for replacing an existing card. The card
' being replaced comes from a CardIssuanceVM. Construction loads the card issuances, by individual
' for foster cases or by family otherwise, into a list shared by all instances. The save command
' checks both inputs and raises SaveButtonPressed only when validation passes. Cancel closes the
' popup and clears the dirty flag.
Option Strict On
Option Explicit On
Option Infer On
Imports Tormevo.Clinic.ViewModel.Lookup
Public Class ReplaceIDCardVM : Inherits ViewModelBase

    Dim m_SelectedDeactivateReason As DeactivateReason
    Dim m_NewCardNumber As String
    Dim m_CardDeactivation As Model.CardDeactivation
    Dim m_CardIssuanceVM As CardIssuanceVM
    Dim m_Deactivatereasons As List(Of DeactivateReason)
    Dim m_ShowPopup As Boolean
    Dim m_IsValidationActive As Boolean = True
    Private ReadOnly m_PropertiesToValidate As String() =
        {
            NameOf(SelectedDeactivateReason),
            NameOf(NewCardNumber)
        }
    ''' <summary>
    ''' Shared, so each new instance overwrites the list for every other instance.
    ''' </summary>
    Shared m_CardIssuanceList As IList(Of Tormevo.Model.CardIssuance)
    Private m_ActiveMembersList As Tormevo.Model.CardIssuance


    Public Event SaveButtonPressed()
    Sub New(ByVal _CardIssuanceVM As CardIssuanceVM, ByVal FamilyID As Integer, ByVal Individual As Model.Individual, ByVal IsFoster As Boolean)
        ' Individual is read only in the foster branch, so it may be Nothing otherwise, and
        ' FamilyID is ignored for foster cards.
        MyBase.New()
        Me.CardIssuanceVM = _CardIssuanceVM
        m_ActiveMembersList = New Tormevo.Model.CardIssuance()
        If IsFoster Then
            m_CardIssuanceList = m_ActiveMembersList.GetFosterCardIssuances(Individual.ID)
        Else
            m_CardIssuanceList = m_ActiveMembersList.GetCardIssuances(FamilyID)
        End If
        ListenforErrorChanges = True
        ' Resets dirty last, so the page starts clean after construction.
        PageIsDirty = False
    End Sub

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged(NameOf(ShowPopup))
        End Set
    End Property


    Public Property SelectedDeactivateReason() As DeactivateReason
        Get
            Return m_SelectedDeactivateReason
        End Get

        Set(ByVal value As DeactivateReason)
            ' Clearing first drops a stale "required" error as soon as the user picks a reason;
            ' any assignment marks the page dirty.
            ClearValidationErrors(NameOf(SelectedDeactivateReason))
            m_SelectedDeactivateReason = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(SelectedDeactivateReason))
        End Set
    End Property

    Public Property NewCardNumber() As String
        Get
            Return m_NewCardNumber
        End Get

        Set(ByVal value As String)
            ClearValidationErrors(NameOf(NewCardNumber))
            ' VB string comparison treats Nothing and "" as equal, so changing Nothing to "" does
            ' not dirty the page.
            If m_NewCardNumber <> value Then
                PageIsDirty = True
            End If
            m_NewCardNumber = value
            RaisePropertyChanged(NameOf(NewCardNumber))

        End Set
    End Property
    Public ReadOnly Property CardHolderName() As String
        Get
            ' Both card fields delegate to CardIssuanceVM and need it set.
            Return CardIssuanceVM.CardHolderName
        End Get
    End Property
    Public ReadOnly Property OldCardNumber() As String
        Get
            Return CardIssuanceVM.CardNumber
        End Get
    End Property
    Public Property CardIssuanceVM() As CardIssuanceVM
        Get
            Return m_CardIssuanceVM
        End Get

        Set(value As CardIssuanceVM)
            m_CardIssuanceVM = value
        End Set
    End Property
    Public ReadOnly Property DeactivateReason() As IList(Of DeactivateReason)
        Get
            Return ConfigurationVM.DeactivateReason
        End Get
    End Property

    Public Property IsCustomContentOpen() As Boolean
        Get
            Return m_IsCustomContentOpen
        End Get
        Set(ByVal value As Boolean)
            m_IsCustomContentOpen = value
            RaisePropertyChanged(NameOf(IsCustomContentOpen))
        End Set
    End Property
    Private m_IsCustomContentOpen As Boolean
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is built on every read.
            Return New RelayCommand(AddressOf OnReplaceCardSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnReplaceCardCancel)
        End Get
    End Property

    Private Sub OnReplaceCardSave(ByVal param As Object)
        ' Each field is checked independently, so errors accumulate. For example, an empty number
        ' and no reason give two errors, the summary is shown, and no event is raised.
        If String.IsNullOrEmpty(NewCardNumber) Then
            AddValidationError(NameOf(NewCardNumber), StringTable.IDCardIssuance.CardNumberRequired, MessageType.Erratum)
            RaisePropertyChanged(NameOf(NewCardNumber))
        Else
            ' The duplicate lookup runs only for a non-empty number.
            Dim Duplicate = Model.CardIssuance.IsCardNumberAlreadyUsed(NewCardNumber, 7)
            If Duplicate Then
                AddValidationError((NameOf(NewCardNumber)), StringTable.EBTCardIssuance.ValidationErrorMessages.IsDuplicateCardNumber, MessageType.Erratum)
                RaisePropertyChanged(NameOf(NewCardNumber))
            End If

        End If

        If SelectedDeactivateReason Is Nothing Then
            AddValidationError((NameOf(SelectedDeactivateReason)), StringTable.IDCardIssuance.DeactivateReasonRequired, MessageType.Erratum)
            RaisePropertyChanged(NameOf(SelectedDeactivateReason))
        End If

        ' IsValid is decided after every check has had a chance to add its error.
        If IsValid Then
            RaiseEvent SaveButtonPressed()
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub
    Private Sub OnReplaceCardCancel(ByVal param As Object)
        ' Entered values and validation errors are left as they are; only the visibility and dirty
        ' flags are reset.
        ShowPopup = False
        PageIsDirty = False
        IsCustomContentOpen = False

    End Sub
End Class
