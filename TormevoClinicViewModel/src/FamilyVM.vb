''' <summary>
''' A family's basic information (languages and the like) as edited on the family screens, with the
''' family's members; Save stores the basic information once a field of it changed.
''' </summary>
Public Class FamilyVM
    Inherits ViewModelBase

    ''' <summary>The family open in participant services (the shell creates the "FamilyView" page so).</summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
    End Sub

    Public Sub New(family As Model.Family)
        m_Family = family
        LoadMembers()
    End Sub

    ''' <summary>The family being edited; the family's controls (languages and others) write into it.</summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property
    Private m_Family As Model.Family

    ''' <summary>Set by the family's controls when a basic-information field (such as a language) changes, so the family screen knows that part needs saving.</summary>
    Public Property IsBasicInfoUpdated As Boolean
        Get
            Return m_IsBasicInfoUpdated
        End Get
        Set(value As Boolean)
            m_IsBasicInfoUpdated = value
            RaisePropertyChanged("IsBasicInfoUpdated")
            If value Then PageIsDirty = True
        End Set
    End Property
    Private m_IsBasicInfoUpdated As Boolean

    ''' <summary>The family's living members.</summary>
    Public Property Members As ObservableCollection(Of ApplicantListMemberVM)
        Get
            Return m_Members
        End Get
        Set(value As ObservableCollection(Of ApplicantListMemberVM))
            m_Members = value
            RaisePropertyChanged("Members")
        End Set
    End Property
    Private m_Members As New ObservableCollection(Of ApplicantListMemberVM)

    ''' <summary>Stores the family's basic information.</summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(param) m_Family IsNot Nothing AndAlso Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>The members the family carries, else those stored for it.</summary>
    Private Sub LoadMembers()
        If m_Family Is Nothing Then Return
        Dim individuals As List(Of Model.Individual) = If(m_Family.LivingIndividuals, m_Family.AllIndividuals)
        If (individuals Is Nothing OrElse individuals.Count = 0) AndAlso m_Family.ID > 0 Then
            individuals = Model.Family.GetIndividuals(m_Family.ID).Where(Function(_I) Not _I.DeceasedDate.HasValue).ToList()
        End If
        Members = New ObservableCollection(Of ApplicantListMemberVM)(If(individuals, New List(Of Model.Individual)).Select(Function(_I) New ApplicantListMemberVM(_I)))
    End Sub

    Private Sub OnSave(ByVal param As Object)
        If m_Family.SaveFamilyAndIndividuals(New List(Of Model.Individual)) Then
            IsBasicInfoUpdated = False
            PageIsDirty = False
            PostStatusMessage("The family was saved.")
        Else
            AddValidationError("Family", "The family could not be saved.")
            IsValidationErrorSummaryVisible = True
        End If
    End Sub
End Class
