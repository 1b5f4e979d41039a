''' <summary>
''' Popup that adds participants to a family and searches for duplicates of them first. The participant
''' entered (name, date of birth, WIC category, gender) is looked for among the stored participants; when
''' some match, the duplicate popup shows them and the participant is added only on Continue (Open leaves
''' for the family found). For a saved family, OK saves the participants added as its members and raises
''' OKCommand; for a new family (ApplicantVM) the family's save stores them.
''' </summary>
Public Class ApplicantControl
    Inherits ViewModelBase

    Public Event OKCommand()
    Public Event OnDuplicateParticipantResultsShowOrHide(ByVal Show As Boolean)
    Public Event DuplicateParticipantsFoundAndDecidedToNavigateAway()

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private ReadOnly m_Family As Model.Family
    Private ReadOnly m_Individuals As ObservableCollection(Of ApplicantListMemberVM)
    Private ReadOnly m_IsFoster As Boolean
    Private ReadOnly m_PhysicalAddress As Model.Address

    ''' <summary>Participants for a family not saved yet.</summary>
    Public Sub New()
        m_Individuals = New ObservableCollection(Of ApplicantListMemberVM)()
    End Sub

    ''' <summary>The family the participants join; Nothing for a family not saved yet.</summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

    Public ReadOnly Property IsFoster As Boolean
        Get
            Return m_IsFoster
        End Get
    End Property

    Public ReadOnly Property PhysicalAddress As Model.Address
        Get
            Return m_PhysicalAddress
        End Get
    End Property

    ''' <summary>The family's members and the participants added.</summary>
    Public ReadOnly Property Individuals As ObservableCollection(Of ApplicantListMemberVM)
        Get
            Return m_Individuals
        End Get
    End Property

    ''' <summary>The participants added, not saved yet.</summary>
    Public ReadOnly Property NewIndividuals As List(Of Model.Individual)
        Get
            Return m_Individuals.Where(Function(_M) Not _M.IsExisting).Select(Function(_M) _M.IndividualModel).ToList()
        End Get
    End Property

    Private m_SelectedIndividual As ApplicantListMemberVM
    Public Property SelectedIndividual As ApplicantListMemberVM
        Get
            Return m_SelectedIndividual
        End Get
        Set(value As ApplicantListMemberVM)
            m_SelectedIndividual = value
            RaisePropertyChanged("SelectedIndividual")
        End Set
    End Property

#Region "The participant being entered"

    Private m_FirstName As String
    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Private m_MiddleName As String
    Public Property MiddleName As String
        Get
            Return m_MiddleName
        End Get
        Set(value As String)
            m_MiddleName = value
            RaisePropertyChanged("MiddleName")
        End Set
    End Property

    Private m_LastName As String
    Public Property LastName As String
        Get
            Return m_LastName
        End Get
        Set(value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Private m_DateOfBirth As Date?
    Public Property DateOfBirth As Date?
        Get
            Return m_DateOfBirth
        End Get
        Set(value As Date?)
            m_DateOfBirth = value
            RaisePropertyChanged("DateOfBirth")
        End Set
    End Property

    ''' <summary>The WIC categories a participant can be added in: the five stored ones (the enum's other names repeat them or stand for none).</summary>
    Public ReadOnly Property WicCategories As List(Of Model.WicCategory)
        Get
            Return New List(Of Model.WicCategory) From {Model.WicCategory.Pregnant, Model.WicCategory.Breastfeeding, Model.WicCategory.NonBreastfeeding, Model.WicCategory.Infant, Model.WicCategory.Child}
        End Get
    End Property

    Private m_SelectedWicCategory As Model.WicCategory = Model.WicCategory.Pregnant
    Public Property SelectedWicCategory As Model.WicCategory
        Get
            Return m_SelectedWicCategory
        End Get
        Set(value As Model.WicCategory)
            m_SelectedWicCategory = value
            RaisePropertyChanged("SelectedWicCategory")
        End Set
    End Property

    Public ReadOnly Property Genders As List(Of Model.Gender)
        Get
            Return [Enum].GetValues(GetType(Model.Gender)).Cast(Of Model.Gender)().ToList()
        End Get
    End Property

    Private m_SelectedGender As Model.Gender = Model.Gender.Female
    Public Property SelectedGender As Model.Gender
        Get
            Return m_SelectedGender
        End Get
        Set(value As Model.Gender)
            m_SelectedGender = value
            RaisePropertyChanged("SelectedGender")
        End Set
    End Property

#End Region

#Region "Commands"

    ''' <summary>Adds the participant entered, once the search for duplicates of it is answered.</summary>
    Public ReadOnly Property AddParticipantCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddParticipant, Function(param) Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>Takes a participant added (not yet saved) off the list.</summary>
    Public ReadOnly Property RemoveParticipantCommand As ICommand
        Get
            Return New RelayCommand(Sub(param) m_Individuals.Remove(m_SelectedIndividual), Function(param) m_SelectedIndividual IsNot Nothing AndAlso Not m_SelectedIndividual.IsExisting)
        End Get
    End Property

    ''' <summary>Saves the participants added as members of the saved family, then raises OKCommand.</summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(param) m_Family IsNot Nothing AndAlso NewIndividuals.Count > 0 AndAlso Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(param) ShowPopup = False)
        End Get
    End Property

#End Region

    ''' <summary>The participant entered is complete: first and last name and a date of birth not in the future.</summary>
    Private Function ValidateParticipant() As Boolean
        ClearAllValidationErrors()
        If String.IsNullOrWhiteSpace(m_FirstName) Then AddValidationError("FirstName", "First name is required.")
        If String.IsNullOrWhiteSpace(m_LastName) Then AddValidationError("LastName", "Last name is required.")
        If Not m_DateOfBirth.HasValue Then
            AddValidationError("DateOfBirth", "Date of birth is required.")
        ElseIf m_DateOfBirth.Value.Date > Model.TormevoDate.Today Then
            AddValidationError("DateOfBirth", "Date of birth cannot be in the future.")
        End If
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    Private Sub OnAddParticipant(ByVal param As Object)
        If Not ValidateParticipant() Then Return
        Dim found = Model.FamilySearch_Result.GetSearchResults(False, True, False, False, m_FirstName.Trim(), True, m_LastName.Trim(), True, Nothing, m_DateOfBirth, True,
                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, False, Nothing, False)
        Dim duplicates = If(found, New List(Of Model.FamilySearch_Result)).Where(Function(_R) m_Family Is Nothing OrElse _R.FamilyID <> m_Family.ID).
            Select(Function(_R) New Model.IndividualDuplicateSearchResult With {.ID = _R.ID, .FamilyID = _R.FamilyID, .FirstName = _R.FirstName, .MiddleName = _R.MiddleName,
                                                                                .LastName = _R.LastName, .DateOfBirth = m_DateOfBirth.Value}).ToList()
        If duplicates.Count = 0 Then
            AddEnteredParticipant()
            Return
        End If
        DuplicateSearchResultsVM = New DuplicateSearchVM(duplicates) With {.MessageBoxVM = Me.MessageBoxVM}
        AddHandler DuplicateSearchResultsVM.CloseButtonPressed, AddressOf OnDuplicateSearchClosed
        DuplicateSearchResultsVM.ShowPopup = True
        RaiseEvent OnDuplicateParticipantResultsShowOrHide(True)
    End Sub

    Private Sub OnDuplicateSearchClosed()
        RemoveHandler DuplicateSearchResultsVM.CloseButtonPressed, AddressOf OnDuplicateSearchClosed
        RaiseEvent OnDuplicateParticipantResultsShowOrHide(False)
        Select Case DuplicateSearchResultsVM.SearchResultsStatus
            Case DuplicateSearchResultStatus.Continue
                AddEnteredParticipant()
            Case DuplicateSearchResultStatus.OpenSelected
                DuplicateSearchResultsVM.ShowPopup = False
                ShowPopup = False
                RaiseEvent DuplicateParticipantsFoundAndDecidedToNavigateAway()
        End Select
    End Sub

    ''' <summary>Adds the participant entered to the list (an infant or a child as a child of that category, else a woman) and clears the entry.</summary>
    Private Sub AddEnteredParticipant()
        ' The member's constructor makes a child for the child categories Child1_4 and Child5 only.
        Dim isChild = {Model.WicCategory.Infant, Model.WicCategory.Child, Model.WicCategory.Child1_4, Model.WicCategory.Child5}.Contains(m_SelectedWicCategory)
        Dim member As New ApplicantListMemberVM(m_FirstName.Trim(), m_LastName.Trim(), m_MiddleName, Nothing, If(isChild, Model.WicCategory.Child1_4, m_SelectedWicCategory), m_SelectedGender, Nothing, m_DateOfBirth,
                                                Nothing, m_IsFoster, Nothing, Nothing)
        Dim individual As Model.Individual = member.IndividualModel
        individual.IsChild = TypeOf individual Is Model.Child
        individual.IsWoman = Not individual.IsChild
        If isChild Then
            DirectCast(individual, Model.Child).WicCategory = If(m_SelectedWicCategory = Model.WicCategory.Infant, Model.WicCategory.Infant, Model.WicCategory.Child)
            member.Initialize(individual) ' the row shows the child's category
        End If
        m_Individuals.Add(member)
        FirstName = Nothing
        MiddleName = Nothing
        DateOfBirth = Nothing
        PageIsDirty = True
    End Sub

    ''' <summary>Saves the participants added as members of the family (living at its physical address).</summary>
    Private Sub OnSave(ByVal param As Object)
        If m_PhysicalAddress IsNot Nothing AndAlso m_Family.PhysicalAddress Is Nothing Then m_Family.PhysicalAddress = m_PhysicalAddress
        If m_Family.SaveFamilyAndIndividuals(NewIndividuals) Then
            PageIsDirty = False
            RaisePropertyChanged("Individuals")
            RaiseEvent OKCommand()
        Else
            AddValidationError("Individuals", "The participants could not be saved.")
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>Participants added to a saved family, next to its members, living at its physical address.</summary>
    Public Sub New(Family As Model.Family, Individuals As ObservableCollection(Of ApplicantListMemberVM), PhysicalAddress As Model.Address)
        Me.New(Family, Individuals, False, PhysicalAddress)
    End Sub

    ''' <summary>As above, for a foster family when IsFoster.</summary>
    Public Sub New(Family As Model.Family, Individuals As ObservableCollection(Of ApplicantListMemberVM), IsFoster As Boolean, PhysicalAddress As Model.Address)
        m_Family = Family
        m_Individuals = Individuals
        m_IsFoster = IsFoster
        m_PhysicalAddress = PhysicalAddress
    End Sub

    Private m_DuplicateSearchResultsVM As DuplicateSearchVM
    ''' <summary>The possible duplicates of the participants being added, shown in the duplicate popup.</summary>
    Public Property DuplicateSearchResultsVM As DuplicateSearchVM
        Get
            Return m_DuplicateSearchResultsVM
        End Get
        Set(value As DuplicateSearchVM)
            m_DuplicateSearchResultsVM = value
            RaisePropertyChanged("DuplicateSearchResultsVM")
        End Set
    End Property

    Private m_DuplicateSearchResultsPopupTitle As String = "Duplicate Participants - Search Results"
    Public Property DuplicateSearchResultsPopupTitle As String
        Get
            Return m_DuplicateSearchResultsPopupTitle
        End Get
        Set(value As String)
            m_DuplicateSearchResultsPopupTitle = value
            RaisePropertyChanged("DuplicateSearchResultsPopupTitle")
        End Set
    End Property
End Class
