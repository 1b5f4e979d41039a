''' <summary>
''' Screen that adds a new family (applicant) from the dashboard or the master calendar.
''' FamilySaveSuccessful hands over the saved family once it and its members are saved;
''' ShowClinicMasterCalendar asks to go back to the calendar (with the family saved, or Nothing
''' when the entry is given up), HidePopup to close the popup.
''' </summary>
Public Class ApplicantVM
    Inherits ViewModelBase

    Public Event FamilySaveSuccessful(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
    Public Event ShowClinicMasterCalendar(ByVal Value As Object)
    Public Event HidePopup()

    Private ReadOnly m_Family As Model.Family
    Private ReadOnly m_Parent As ViewModelBase
    Private ReadOnly m_ApplicantControlVM As ApplicantControl
    Private ReadOnly m_ParentGuardian1VM As ParentGuardianControlVM

    ''' <summary>A new applicant as a page of its own (the menu and FamilySearch's add open the view by name).</summary>
    Public Sub New()
        Me.New(CType(Nothing, ViewModelBase))
    End Sub

    ''' <summary>A new family, from the screen (dashboard or calendar) that shows it as a popup.</summary>
    Public Sub New(Parent As ViewModelBase)
        m_Parent = Parent
        m_Family = New Model.Family With {.PhysicalAddress = New Model.Address, .AllIndividuals = New List(Of Model.Individual), .LivingIndividuals = New List(Of Model.Individual)}
        m_ApplicantControlVM = New ApplicantControl()
        m_ParentGuardian1VM = New ParentGuardianControlVM(Nothing, ParentGuardianCareTakerType.ParentGuardian1)
        ShareMessageBox()
    End Sub

    ''' <summary>An existing (e.g. online) family, opened as a page of its own when Parent is Nothing.</summary>
    Public Sub New(Family As Model.Family, Parent As ViewModelBase)
        m_Family = Family
        m_Parent = Parent
        If m_Family.PhysicalAddress Is Nothing Then m_Family.PhysicalAddress = New Model.Address
        m_ApplicantControlVM = New ApplicantControl(Family, New ObservableCollection(Of ApplicantListMemberVM)(If(Family.AllIndividuals, New List(Of Model.Individual)).Select(Function(_I) New ApplicantListMemberVM(_I))), Family.PhysicalAddress)
        m_ParentGuardian1VM = New ParentGuardianControlVM(Family.ParentGuardian1, ParentGuardianCareTakerType.ParentGuardian1)
        ShareMessageBox()
    End Sub

    Private Sub ShareMessageBox()
        MessageBoxVM = If(m_Parent IsNot Nothing AndAlso m_Parent.MessageBoxVM IsNot Nothing, m_Parent.MessageBoxVM, New MessageBoxVM)
        m_ApplicantControlVM.MessageBoxVM = MessageBoxVM
    End Sub

    ''' <summary>The family's participants, and the search for duplicates of them.</summary>
    Public ReadOnly Property ApplicantControlVM As ApplicantControl
        Get
            Return m_ApplicantControlVM
        End Get
    End Property

    ''' <summary>The family's parent/guardian 1 (name, birth date, SSN, identity document, marital status, education).</summary>
    Public ReadOnly Property ParentGuardian1VM As ParentGuardianControlVM
        Get
            Return m_ParentGuardian1VM
        End Get
    End Property

    ''' <summary>The family entered (its e-mail, physical address and the like).</summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

    ''' <summary>Shown as a page of its own (no parent screen).</summary>
    Public ReadOnly Property IsPage As Boolean
        Get
            Return m_Parent Is Nothing
        End Get
    End Property

    ''' <summary>Saves the family with the participants added.</summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(param) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelEntry)
        End Get
    End Property

    ''' <summary>
    ''' Saves the family (at the signed-in clinic, speaking its language, when it has none) with its parent/guardian 1, checked by
    ''' its own Validate, and then its participants as its members;
    ''' FamilySaveSuccessful hands the family over, and the popup closes. A family needs one participant at least.
    ''' </summary>
    Private Sub OnSave(ByVal param As Object)
        ClearAllValidationErrors()
        ValidateChildViewModel(m_ParentGuardian1VM)
        Dim members As List(Of Model.Individual) = m_ApplicantControlVM.NewIndividuals
        If members.Count = 0 AndAlso If(m_Family.AllIndividuals, New List(Of Model.Individual)).Count = 0 Then
            AddValidationError("ApplicantControlVM", "Add at least one participant to the family.")
        End If
        IsValidationErrorSummaryVisible = Not IsValid
        If Not IsValid Then Return

        If m_Family.ClinicID = 0 AndAlso Model.Clinic.Current IsNot Nothing Then m_Family.ClinicID = Model.Clinic.Current.ID
        ' A new family speaks the clinic's language (as LanguageControlVM defaults it), which its appointments take.
        If m_Family.lkLanguageSpokenID = 0 AndAlso Model.ClinicConfiguration.Current IsNot Nothing Then m_Family.lkLanguageSpokenID = Model.ClinicConfiguration.Current.lkLanguageSpokenID
        m_Family.ParentGuardian1 = m_ParentGuardian1VM.ParentGuardian
        If Not m_Family.SaveFamilyAndIndividuals(members) Then
            AddValidationError("Family", "The family could not be saved.")
            IsValidationErrorSummaryVisible = True
            Return
        End If
        PageIsDirty = False
        m_ApplicantControlVM.PageIsDirty = False
        m_ParentGuardian1VM.PageIsDirty = False
        RaiseEvent FamilySaveSuccessful(Me, New SelectFamiltyEventArgs(m_Family))
        If IsPage Then
            PostStatusMessage("The family was saved.")
        Else
            RaiseEvent ShowClinicMasterCalendar(m_Family)
            RaiseEvent HidePopup()
        End If
    End Sub

    Private Sub OnCancelEntry(ByVal param As Object)
        If IsPage Then
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
        Else
            RaiseEvent ShowClinicMasterCalendar(Nothing)
            RaiseEvent HidePopup()
        End If
    End Sub
End Class
