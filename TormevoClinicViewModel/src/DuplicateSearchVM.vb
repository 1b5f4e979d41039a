' Builds the state behind a duplicate-person search dialog. The constructor wraps each search
' result in a PossibleDuplicate. Selecting one loads that person's family and individual into a
' WicDupDetails summary for the details panel. The cancel, continue and open commands each set
' ShowPopup and a DuplicateSearchResultStatus, then raise CloseButtonPressed, so the host reads
' SearchResultsStatus when that event fires. Open closes the dialog only after the user answers
' Yes to a navigate-away confirmation. WicDupDetails refetches the family from the cache whenever
' its guardian, address or phone data is read.
Imports System.Collections.Generic
Imports System.Windows
Imports Tormevo.Framework
Imports Tormevo.Logging

''' <summary>
''' Each command handler sets the status field before raising CloseButtonPressed, so a subscriber
''' that reads SearchResultsStatus inside the event sees the outcome of that button.
''' </summary>
Public Class DuplicateSearchVM
    Inherits ViewModelBase

    Private m_SelectedPerson As PossibleDuplicate
    Private m_CurrentDetails As WicDupDetails
    Private m_SelectedFamily As Model.Family
    Private m_SelectedIndividual As Model.Individual
    Private m_DuplicateSearchResults As New List(Of PossibleDuplicate)
    Private m_ShowPopup As Boolean
    Private m_SearchResultsStatus As DuplicateSearchResultStatus
    ''' <summary>
    ''' BPCancelCommand's enabling condition reads this field; it defaults to True, so cancel stays
    ''' enabled until a caller sets it to False.
    ''' </summary>
    Private m_IsCancelOrCloseAllowed As Boolean = True 'toggles on/off the close or open family buttons
    Public Event CloseButtonPressed()

    Public Sub New(ByVal SearchResults As List(Of Model.IndividualDuplicateSearchResult))

        ' Results are wrapped one-to-one in input order. An empty list leaves
        ' DuplicateSearchResults empty, and a Nothing list throws at the For Each.
        For Each PossibleDuplicateResult As Model.IndividualDuplicateSearchResult In SearchResults
            Dim PD As New PossibleDuplicate(PossibleDuplicateResult)
            Me.DuplicateSearchResults.Add(PD)
        Next

    End Sub

    Public Property SelectedPerson() As PossibleDuplicate
        Get
            Return m_SelectedPerson
        End Get
        Set(ByVal value As PossibleDuplicate)
            m_SelectedPerson = value
            ' Setting Nothing leaves SelectedFamily, SelectedIndividual and CurrentDetails at
            ' their previous values; only IsPersonSelected turns False.
            If Not value Is Nothing Then
                ' The family is found by the result's FamilyID and the individual by its
                ' ParticipantID. WicDupDetails reads Individual.FullName in its constructor, so a
                ' lookup that returns Nothing makes the next line throw.
                SelectedFamily = Model.Family.GetFamily(m_SelectedPerson.FamilyID)
                SelectedIndividual = Model.Family.GetIndividualByParticipantID(m_SelectedPerson.ParticipantID)
                CurrentDetails = New WicDupDetails(m_SelectedFamily, SelectedIndividual)
            End If
            ' Neither CurrentDetails nor IsPersonSelected notifies on its own, so this single call
            ' is what refreshes bindings to the details and to the selection flag.
            RaisePropertyChanged("CurrentDetails", "IsPersonSelected")
        End Set
    End Property

    Public ReadOnly Property IsPersonSelected() As Boolean
        Get
            Return Not m_SelectedPerson Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' The setter raises no change notification; the SelectedPerson setter raises it after
    ''' assigning.
    ''' </summary>
    Public Property CurrentDetails() As WicDupDetails
        Get
            Return m_CurrentDetails
        End Get
        Set(ByVal value As WicDupDetails)
            m_CurrentDetails = value
        End Set
    End Property

    Public Property SelectedFamily() As Model.Family
        Get
            Return m_SelectedFamily
        End Get
        Set(ByVal value As Model.Family)
            m_SelectedFamily = value
        End Set
    End Property

    Public Property SelectedIndividual() As Model.Individual
        Get
            Return m_SelectedIndividual
        End Get
        Set(ByVal value As Model.Individual)
            m_SelectedIndividual = value
        End Set
    End Property

    Public Property DuplicateSearchResults() As List(Of PossibleDuplicate)
        Get
            Return m_DuplicateSearchResults
        End Get
        Set(ByVal value As List(Of PossibleDuplicate))
            m_DuplicateSearchResults = value
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' The command handlers write m_SearchResultsStatus directly and no notification is raised, so
    ''' callers read this value after CloseButtonPressed rather than binding to it.
    ''' </summary>
    Public Property SearchResultsStatus() As DuplicateSearchResultStatus
        Get
            Return m_SearchResultsStatus
        End Get
        Set(ByVal value As DuplicateSearchResultStatus)
            m_SearchResultsStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the shared system configuration on each get, with no change notification.
    ''' </summary>
    Public ReadOnly Property IsSSNVisible() As Boolean
        Get
            Return Model.SystemConfiguration.Current.IsSSNVisible
        End Get
    End Property

    Public Property IsCancelOrCloseAllowed() As Boolean
        Get
            Return m_IsCancelOrCloseAllowed
        End Get
        Set(ByVal value As Boolean)
            m_IsCancelOrCloseAllowed = value
            RaisePropertyChanged("IsCancelOrCloseAllowed")
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new RelayCommand whose enabling check reads IsCancelOrCloseAllowed at the
    ''' time it is queried.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel, _
                                      Function()
                                          Return IsCancelOrCloseAllowed
                                      End Function)
        End Get
    End Property

    Private Sub OnCancel(ByVal param As Object)
        ShowPopup = False
        m_SearchResultsStatus = DuplicateSearchResultStatus.NotRun
        RaiseEvent CloseButtonPressed()
    End Sub

    Public ReadOnly Property ContinueCommand() As System.Windows.Input.ICommand
        Get
            ' No enabling condition is passed, unlike the cancel and open commands.
            Return New RelayCommand(AddressOf OnContinue)
        End Get
    End Property

    Private Sub OnContinue(ByVal param As Object)
        ShowPopup = False
        m_SearchResultsStatus = DuplicateSearchResultStatus.Continue
        RaiseEvent CloseButtonPressed()
    End Sub

    Public ReadOnly Property OpenCommand() As System.Windows.Input.ICommand
        Get
            ' The enabling check depends on IsPersonSelected, so Open needs a selected row.
            Return New RelayCommand(AddressOf OnOpen, _
                                      Function()
                                          Return IsPersonSelected
                                      End Function)
        End Get
    End Property

    ''' <summary>
    ''' Nothing closes here; the Yes/No answer is handled in
    ''' OnNavigateToAnotherFamilyMessageBoxClosed.
    ''' </summary>
    Private Sub OnOpen(ByVal param As Object)
        ShowMessageBox(StringTable.Family.InformationMessages.NavigateAwayConfirmQuestion, _
                       StringTable.Family.InformationMessages.NavigateAwayConfirmMessageBoxTitle, _
                       MessageBoxButton.YesNo, _
                       MessageBoxImage.Question, _
                       AddressOf OnNavigateToAnotherFamilyMessageBoxClosed, _
                       False)
    End Sub

    Private Sub OnNavigateToAnotherFamilyMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)

        ' A No answer leaves the dialog open with its status unchanged. Unlike cancel and
        ' continue, this path sets ShowPopup to True.
        If e.Result = MessageBoxResult.Yes Then
            ShowPopup = True
            m_SearchResultsStatus = DuplicateSearchResultStatus.OpenSelected
            RaiseEvent CloseButtonPressed()
        End If
    End Sub

End Class

''' <summary>
''' Wraps one duplicate search result. Every property reads through to the wrapped model except
''' EthnicityInformation, which Initialize computes and stores.
''' </summary>
Public Class PossibleDuplicate
    Inherits ViewModelBase

    Private m_PossibleDuplicate As Model.IndividualDuplicateSearchResult
    Private m_EthnicityInformation As String

    Property PossibleDuplicateModel() As Model.IndividualDuplicateSearchResult
        Get
            Return m_PossibleDuplicate
        End Get
        Set(ByVal value As Model.IndividualDuplicateSearchResult)
            ' Replacing the model reruns Initialize so the stored ethnicity name matches the new
            ' record before the change is announced.
            m_PossibleDuplicate = value
            Initialize()
            RaisePropertyChanged()
        End Set
    End Property

    Property ID() As Integer
        Get
            Return m_PossibleDuplicate.ID
        End Get
        Set(ByVal value As Integer)
            m_PossibleDuplicate.ID = value
        End Set
    End Property

    Public ReadOnly Property ParticipantID() As String
        Get
            Return m_PossibleDuplicate.ParticipantId
        End Get
    End Property

    Public ReadOnly Property FirstName() As String
        Get
            Return m_PossibleDuplicate.FirstName
        End Get
    End Property

    Public ReadOnly Property LastName() As String
        Get
            Return m_PossibleDuplicate.LastName
        End Get
    End Property

    Public ReadOnly Property MiddleName() As String
        Get
            Return m_PossibleDuplicate.MiddleName
        End Get
    End Property

    Public ReadOnly Property AliasName() As String
        Get
            Return m_PossibleDuplicate.AliasName
        End Get
    End Property

    Public ReadOnly Property DateOfBirth() As DateTime
        Get
            Return m_PossibleDuplicate.DateOfBirth
        End Get
    End Property

    Public ReadOnly Property Gender() As String
        Get
            Return m_PossibleDuplicate.Gender
        End Get
    End Property

    Public ReadOnly Property MaidenName() As String
        Get
            Return m_PossibleDuplicate.MaidenName
        End Get
    End Property

    Public ReadOnly Property SSN() As String
        Get
            Return m_PossibleDuplicate.SSN
        End Get
    End Property

    ''' <summary>
    ''' With FirstName "Ann" and LastName "Lee" this gives "Ann Lee". A Nothing part formats as
    ''' empty, so a missing last name leaves "Ann " with a trailing space.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Return String.Format("{0} {1}", FirstName, LastName)
        End Get
    End Property

    Public ReadOnly Property Ethnicity() As Lookup.Ethnicity
        Get
            ' Only a positive ID is looked up; Nothing or 0 returns Nothing. Single throws if
            ' ConfigurationVM.Ethnicities holds no entry, or more than one entry, with that ID.
            If m_PossibleDuplicate.ctEthnicityID.HasValue AndAlso m_PossibleDuplicate.ctEthnicityID.Value > 0 Then
                Return ConfigurationVM.Ethnicities.Single(Function(_E As Lookup.Ethnicity) _E.ID = m_PossibleDuplicate.ctEthnicityID.Value)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property EthnicityInformation() As String
        Get
            Return m_EthnicityInformation
        End Get
    End Property

    Public ReadOnly Property FamilyID() As Integer
        Get
            Return m_PossibleDuplicate.FamilyID
        End Get
    End Property

    Public Sub New(ByVal PossibleDuplicate As Model.IndividualDuplicateSearchResult)
        m_PossibleDuplicate = PossibleDuplicate
        Initialize()
    End Sub

    ''' <summary>
    ''' Runs from the constructor and from the PossibleDuplicateModel setter. Each read of Ethnicity
    ''' repeats the Single lookup, so this runs it twice when an ethnicity is set.
    ''' </summary>
    Private Sub Initialize()
        If Not Ethnicity Is Nothing Then
            m_EthnicityInformation = Ethnicity.Name
        Else
            m_EthnicityInformation = String.Empty
        End If
    End Sub

End Class

''' <summary>
''' Read-only details for one selected person. The name and race text are fixed when it is
''' constructed, while family-based values are read fresh through the Family property.
''' </summary>
Public Class WicDupDetails
    Private m_Family As Model.Family
    Private m_Name As String
    Private m_Individual As Model.Individual
    Private m_IndividualRaceInformation As String

    Public Sub New(ByVal Family As Model.Family, ByVal Individual As Model.Individual)
        m_Family = Family
        m_Individual = Individual
        m_Name = Individual.FullName

        ' Race names are appended with ", " after each one, and RemoveLast(", ") is then applied
        ' to that text. For two races A and B the loop builds "A, B, ". A Nothing or empty race
        ' list yields String.Empty.
        If Not m_Individual.IndividualRaces Is Nothing AndAlso m_Individual.IndividualRaces.Count > 0 Then
            For Each IR As Model.IndividualRace In m_Individual.IndividualRaces
                m_IndividualRaceInformation += IR.Race.Name + ", "
            Next
            If Not String.IsNullOrEmpty(m_IndividualRaceInformation) Then
                m_IndividualRaceInformation = m_IndividualRaceInformation.RemoveLast(", ")
            End If
        Else
            m_IndividualRaceInformation = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Each read replaces m_Family with the cached copy for the same ID. Every guardian, address
    ''' and phone property goes through here, so each of those reads does a cache retrieval.
    ''' FamilyID below reads m_Family directly without reloading.
    ''' </summary>
    Public ReadOnly Property Family() As Model.Family
        Get
            'we have to reload, we wouldn't always have mailing address.
            If Not m_Family Is Nothing Then m_Family = Model.Cache.Retrieve(Of Model.Family)(m_Family.ID)
            Return m_Family
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property FamilyID() As String
        Get
            Return m_Family.WicId
        End Get
    End Property

    Public ReadOnly Property WICCategory() As String
        Get
            ' Reads through Application and then WICCategory with no Nothing checks.
            Return m_Individual.Application.WICCategory.Name
        End Get
    End Property

    Public ReadOnly Property MedicaidID() As String
        Get
            Return m_Individual.MedicaidNumber
        End Get
    End Property

    Public ReadOnly Property ParentGuardian1Name() As String
        Get
            ' ParentGuardian1 is read without a Nothing check, while ParentGuardian2 and CareTaker
            ' are checked first.
            Return Family.ParentGuardian1.FullName
        End Get
    End Property

    Public ReadOnly Property ParentGuardian1SSN() As String
        Get
            ' A Nothing SSN becomes String.Empty here. The guardian 2 and caretaker SSN properties
            ' return the stored value as is once the person exists.
            If Family.ParentGuardian1.SSN Is Nothing Then
                Return String.Empty
            Else
                Return Family.ParentGuardian1.SSN
            End If
        End Get
    End Property

    Public ReadOnly Property ParentGuardian2Name() As String
        Get
            If Family.ParentGuardian2 Is Nothing Then
                Return String.Empty
            Else
                Return Family.ParentGuardian2.FullName
            End If

        End Get
    End Property

    Public ReadOnly Property ParentGuardian2SSN() As String
        Get
            If Family.ParentGuardian2 Is Nothing Then
                Return String.Empty
            Else
                Return Family.ParentGuardian2.SSN
            End If
        End Get
    End Property

    Public ReadOnly Property CareTakerName() As String
        Get
            If Family.CareTaker Is Nothing Then
                Return String.Empty
            Else
                Return Family.CareTaker.FullName
            End If
        End Get
    End Property

    Public ReadOnly Property CareTakerSSN() As String
        Get
            If Family.CareTaker Is Nothing Then
                Return String.Empty
            Else
                Return Family.CareTaker.SSN
            End If
        End Get
    End Property

    Public ReadOnly Property MailingAddress() As String
        Get
            ' Uses the physical address when the family has no mailing address.
            If Family.MailingAddress Is Nothing Then
                Return Family.PhysicalAddress.GetFullAddress()
            Else
                Return Family.MailingAddress.GetFullAddress()
            End If
        End Get
    End Property

    Public ReadOnly Property TelephoneNumbers() As List(Of Model.Phone)
        Get
            ' Copies the family's phones into a new list on every read, so adding to or removing
            ' from the returned list does not change Family.Telephones.
            Dim Phones As New List(Of Model.Phone)
            For Each Phone As Model.Phone In Family.Telephones
                Phones.Add(Phone)
            Next
            Return Phones
        End Get
    End Property

    Public ReadOnly Property IndividualRaceInformation() As String
        Get
            Return m_IndividualRaceInformation
        End Get
    End Property

    Public ReadOnly Property IndividualWICStatus() As String
        Get
            ' The status value is turned into its string form and mapped to a display name by
            ' GetWICStatusName.
            Return Model.Individual.GetWICStatusName(m_Individual.WicStatus.ToString)
        End Get
    End Property
End Class
