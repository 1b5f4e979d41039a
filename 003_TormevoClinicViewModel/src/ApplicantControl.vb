''' <summary>
''' Popup that adds participants to a family and searches for duplicates of them first.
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
