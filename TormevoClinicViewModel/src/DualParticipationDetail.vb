' Presents two participation records side by side so a worker can either link them as duplicate
' individuals or disassociate them, then return to the dual participation search. Each record is
' wrapped in a nested helper that formats its fields for binding and shows "N/A" for other-state
' records. Marking a helper as duplicate raises an event that the outer view model handles by
' clearing the mark on the other helper, so at most one stays marked. Linking validates the pair
' and may merge it in Cnds first. It then asks for confirmation, saves the link, removes the row
' from the parent search and navigates back to it.
Imports System.Text.RegularExpressions
Imports System.Windows

''' <summary>
''' View model for the dual participation detail screen. Its two records come either from the
''' constructor arguments or from SearchDualParticipation, and the linking permission is fixed once
''' during construction.
''' </summary>
Public Class DualParticipationDetail
    Inherits ViewModelBase

#Region "Public Properties"
    ''' <summary>
    ''' Read-only display wrapper around one Model.DualParticipationDetail. Most text properties
    ''' return "N/A" for another state's record and an empty string when an optional value is
    ''' missing. Its only mutable state is the IsDuplicate flag.
    ''' </summary>
    Public Class DualParticipationDetailHelper
        Inherits ViewModelBase

        ''' <summary>
        ''' Raised only when IsDuplicate becomes True. It carries this record's IndividualID so the
        ''' owner can clear the flag on the other record.
        ''' </summary>
        Public Event DuplicateSelected(ByVal IndividualID As Integer)

#Region "Public Classes"
        Public Sub New(ByVal DualParticipationSearchResult As Model.DualParticipationDetail)
            m_DualParticipationSearchResult = DualParticipationSearchResult
        End Sub
#End Region

#Region "Private Vars"
        ''' <summary>
        ''' The wrapped record is never replaced, so each property reads it directly and none of
        ''' them raises change notifications.
        ''' </summary>
        Private m_DualParticipationSearchResult As Model.DualParticipationDetail
        Private m_IsDuplicate As Boolean
#End Region

#Region "Public Properties"
        Public ReadOnly Property FamilyWicID As String
            Get
                Return m_DualParticipationSearchResult.FamilyWicID
            End Get
        End Property
        Public ReadOnly Property ParticipantID As String
            Get
                Return m_DualParticipationSearchResult.ParticipantID
            End Get
        End Property
        Public ReadOnly Property IndividualID As Integer
            Get
                Return m_DualParticipationSearchResult.IndividualID
            End Get
        End Property
        Public ReadOnly Property IndividualName As String
            Get
                Return m_DualParticipationSearchResult.ParticipantName
            End Get
        End Property
        Public ReadOnly Property ShowFamilyLink As Boolean
            Get
                ' Controls whether the family link is shown. A null, empty or all-space WIC ID
                ' hides it, which matches the guard in OnShowFamily.
                Return Not String.IsNullOrWhiteSpace(FamilyWicID)
            End Get
        End Property
        Public ReadOnly Property LocalAgencyIDName As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                ' Example: agency 12 named North gives "12 - North". The clinic, participant and
                ' family fields below use the same "ID - name" pattern.
                Return String.Format("{0} - {1}", m_DualParticipationSearchResult.LocalAgencyID, m_DualParticipationSearchResult.LocalAgencyName)
            End Get
        End Property
        Public ReadOnly Property ClinicIDName As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                Return String.Format("{0} - {1}", m_DualParticipationSearchResult.ClinicAlternateID, m_DualParticipationSearchResult.ClinicName)
            End Get
        End Property
        Public ReadOnly Property ParticipantIDName As String
            Get
                ' Unlike the other combined fields, this one is filled in even for other-state
                ' records.
                Return String.Format("{0} - {1}", m_DualParticipationSearchResult.ParticipantID, m_DualParticipationSearchResult.ParticipantName)
            End Get
        End Property
        Public ReadOnly Property FamilyIDName As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                Return String.Format("{0} - {1}", m_DualParticipationSearchResult.FamilyWicID, m_DualParticipationSearchResult.ParentGuardianName)
            End Get
        End Property
        Public ReadOnly Property WICCategory As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.WICCategory IsNot Nothing AndAlso m_DualParticipationSearchResult.WICCategory <> String.Empty Then
                    ' Maps the stored category code to its configured display name. Single throws
                    ' if the code matches no configured category, or more than one.
                    Return ConfigurationVM.WicCategories.Where(Function(_Item) _Item.CategoryCode = m_DualParticipationSearchResult.WICCategory).Single.Name
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property CertificationStartDate As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.CertificationStartDate.HasValue Then
                    ' The "d" format gives the current culture's short date pattern, so the text
                    ' changes with regional settings.
                    Return m_DualParticipationSearchResult.CertificationStartDate.Value.ToString("d")
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property CertificationEffectiveDate As String
            Get
                ' Returns "N/A" for every record, whether it is in-state or not.
                Return "N/A"
            End Get
        End Property
        Public ReadOnly Property CertificationEndDate As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.CertificationEndDate.HasValue Then
                    Return m_DualParticipationSearchResult.CertificationEndDate.Value.ToString("d")
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property Gender As String
            Get
                Return m_DualParticipationSearchResult.Gender
            End Get
        End Property
        Public ReadOnly Property DateofBirth As Date
            Get
                Return m_DualParticipationSearchResult.DateofBirth
            End Get
        End Property
        Public ReadOnly Property BirthWeight As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.BirthWeightCalculated IsNot Nothing Then
                    ' Example: 7 pounds and 8 ounces is shown as "7 lb. 8 oz.".
                    Return String.Format("{0} lb. {1} oz.", m_DualParticipationSearchResult.BirthWeightCalculated.Pounds, m_DualParticipationSearchResult.BirthWeightCalculated.Ounces)
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property AuthorizedRepresentativeName As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                Return m_DualParticipationSearchResult.AuthorizedRepresentativeName
            End Get
        End Property
        Public ReadOnly Property AuthorizedRepresentativeStreetAddress As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                Return m_DualParticipationSearchResult.AuthorizedRepresentativeStreetAddress
            End Get
        End Property
        Public ReadOnly Property AuthorizedRepresentativeCityStateZip As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                Return m_DualParticipationSearchResult.AuthorizedRepresentativeCityStateZip
            End Get
        End Property
        Public ReadOnly Property FoodInstrumentSerialNumber As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.FoodInstrumentSerialNumber.HasValue Then
                    Return m_DualParticipationSearchResult.FoodInstrumentSerialNumber.ToString
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property FoodInstrumentIssuedDate As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.FoodInstrumentIssuedDate.HasValue Then
                    Return m_DualParticipationSearchResult.FoodInstrumentIssuedDate.Value.ToString("d")
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property FoodInstrumentPaidDate As String
            Get
                If m_DualParticipationSearchResult.IsOtherState Then Return "N/A"
                If m_DualParticipationSearchResult.FoodInstrumentPaidDate.HasValue Then
                    Return m_DualParticipationSearchResult.FoodInstrumentPaidDate.Value.ToString("d")
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property Source As String
            Get
                Return m_DualParticipationSearchResult.Source
            End Get
        End Property
        Public ReadOnly Property ParticipationMonth As String
            Get
                Return m_DualParticipationSearchResult.ParticipationMonth
            End Get
        End Property
        Public Property IsDuplicate As Boolean
            Get
                Return m_IsDuplicate
            End Get
            Set(value As Boolean)
                m_IsDuplicate = value
                ' The event fires before the change notification, so the owner clears the other
                ' record's flag first. Clearing this flag does not notify the owner, so both flags
                ' can end up False.
                If m_IsDuplicate Then
                    RaiseEvent DuplicateSelected(m_DualParticipationSearchResult.IndividualID)
                End If
                RaisePropertyChanged("IsDuplicate")
            End Set
        End Property
#End Region

#Region "Commands"

        ''' <summary>
        ''' Loads the family for this record's WIC ID. If one is found, the current-family update
        ''' runs between PageLoading True and False, then the view navigates to the family view. A
        ''' missing family does nothing.
        ''' </summary>
        Private Sub OnShowFamily(ByVal Value As Object)
            If Not String.IsNullOrWhiteSpace(FamilyWicID) Then
                Dim dummyFamily As Model.Family = Model.Family.GetFamily(FamilyWicID)
                If dummyFamily IsNot Nothing Then
                    EventAggregatorservice.EventService.GetEvent(Of Events.PageLoading).Publish(True)
                    EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentFamilyEvent).Publish(dummyFamily)
                    EventAggregatorservice.EventService.GetEvent(Of Events.PageLoading).Publish(False)
                    EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent).Publish("FamilyView")
                End If
            End If


        End Sub
        Public ReadOnly Property ShowFamilyCommand As Windows.Input.ICommand
            Get
                ' Creates a new command on each read, with no CanExecute check. The outer
                ' ShowFamilyCommand, by contrast, requires FamilyView access.
                Return New RelayCommand((Sub(x) OnShowFamily(x)))
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Takes both records and the dual-participation flag from SearchDualParticipation, so those
    ''' must be set before this view model is created. The permission check below reads both
    ''' records' participant IDs.
    ''' </summary>
    Public Sub New()
        m_Participant1 = SearchDualParticipation.Participant1
        m_Participant2 = SearchDualParticipation.Participant2
        m_IsDualParticipation = SearchDualParticipation.IsDualParticipation
        GetAllowParticipantLinkingPermission()
    End Sub
    ''' <summary>
    ''' Works like the parameterless constructor, but the caller supplies the records. When Cnds is
    ''' not bypassed, GetAllowParticipantLinkingPermission reads both ParticipantIDs, so both
    ''' records must be non-null.
    ''' </summary>
    Public Sub New(ByVal Participant1 As Model.DualParticipationDetail, ByVal Participant2 As Model.DualParticipationDetail, ByVal IsDualParticipation As Boolean)
        m_Participant1 = Participant1
        m_Participant2 = Participant2
        m_IsDualParticipation = IsDualParticipation
        GetAllowParticipantLinkingPermission()
    End Sub
    Private m_Participant1 As Model.DualParticipationDetail
    Private m_Participant2 As Model.DualParticipationDetail
    Private m_IsDualParticipation As Boolean

    ''' <summary>
    ''' Built on the first read of DualParticipations and reused after that. OnPrimarySelected,
    ''' OnLink and OnLinkConfirmation use this field directly.
    ''' </summary>
    Private m_DualParticipations As IList(Of DualParticipationDetailHelper)
    Public ReadOnly Property DualParticipations As IList(Of DualParticipationDetailHelper)
        Get
            ' The list stays empty unless both records are present. The Count checks in OnLink and
            ' OnDisassociate rely on this to do nothing in that case.
            If m_DualParticipations Is Nothing Then
                m_DualParticipations = New List(Of DualParticipationDetailHelper)
                If m_Participant1 IsNot Nothing AndAlso m_Participant2 IsNot Nothing Then
                    Dim Helper As New DualParticipationDetailHelper(m_Participant1)
                    ' Both helpers share one handler, so marking either record clears the mark on
                    ' the other.
                    AddHandler Helper.DuplicateSelected, AddressOf OnPrimarySelected
                    m_DualParticipations.Add(Helper)
                    Dim Helper2 As New DualParticipationDetailHelper(m_Participant2)
                    AddHandler Helper2.DuplicateSelected, AddressOf OnPrimarySelected
                    m_DualParticipations.Add(Helper2)
                End If
            End If
            Return m_DualParticipations
        End Get
    End Property
    Public ReadOnly Property IsDualParticipation As Boolean
        Get
            Return m_IsDualParticipation
        End Get
    End Property

    Public ReadOnly Property IsDualIndividualSearchVisible As Boolean
        Get
            ' Read from the current system configuration on every access; it is not cached.
            Return Model.SystemConfiguration.Current.AllowDuplicateIndividualLinking
        End Get
    End Property
    Private Sub OnPrimarySelected(ByVal IndividualID As Integer)
        ' Clears the flag on the record whose IndividualID differs from the one just marked.
        ' Single requires exactly one such record, so two records with the same IndividualID would
        ' throw here.
        m_DualParticipations.Single(Function(x) x.IndividualID <> IndividualID).IsDuplicate = False
    End Sub
#End Region

#Region "Commands"

    ''' <summary>
    ''' Each command property returns a new RelayCommand on every read. The predicate, where one is
    ''' given, is the CanExecute check.
    ''' </summary>
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand((Sub(x) OnCancel(x)))
        End Get
    End Property

    Public ReadOnly Property DisassociateCommand As System.Windows.Input.ICommand
        Get
            ' Disassociation is enabled only with update access to the participant individual
            ' search function.
            Return New RelayCommand((Sub(x) OnDisassociate(x)), Function(x) SecurityManager.HasUpdateAccess(Model.SecurityFunction.ParticipantIndividualSearch, True))
        End Get
    End Property

    Public ReadOnly Property LinkCommand As System.Windows.Input.ICommand
        Get
            ' Enabled by the flag computed once in the constructor, so a permission change made
            ' while the screen is open is not picked up.
            Return New RelayCommand((Sub(x) OnLink(x)), Function(x) m_AllowParticipantLinking)
        End Get
    End Property

    Public ReadOnly Property ShowFamilyCommand As System.Windows.Input.ICommand
        Get
            ' The command parameter is expected to be the WIC ID; OnShowFamily below converts it
            ' to text.
            Return New RelayCommand((Sub(x) OnShowFamily(x)), Function(x) SecurityManager.HasAccess(Model.SecurityFunction.FamilyView, True))
        End Get
    End Property

    Private Sub OnLink(ByVal e As Object)
        ' Reading the property here builds the list if needed before the field is used.
        If DualParticipations.Count <> 0 Then
            ' The record marked IsDuplicate is held as PrimaryIndividual and the unmarked one as
            ' DuplicateIndividual. OnLinkConfirmation stores the marked one as the link's
            ' DuplicateIndividualID. If neither is marked, the user is told to select one.
            Dim PrimaryIndividual As DualParticipationDetailHelper = m_DualParticipations.SingleOrDefault(Function(x) x.IsDuplicate)
            If PrimaryIndividual Is Nothing Then
                ShowMessageBox("Please select a duplicate individual prior to linking the individual records.", "Invalid Selection", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            Else
                Dim DuplicateIndividual As DualParticipationDetailHelper = m_DualParticipations.Single(Function(x) x.IsDuplicate = False)
                ' Validation takes the unmarked record's ID first and the marked record's ID
                ' second.
                Dim IndividualDuplicateLinkValidation As Model.DuplicateIndividualValidation = Model.DuplicateIndividualLink.CanAddDuplicateIndividualLink(DuplicateIndividual.IndividualID, PrimaryIndividual.IndividualID)
                If IndividualDuplicateLinkValidation.ValidationStatus = Model.DuplicateIndividualLinkValidationStatus.IsValid Then
                    ' A Cnds merge is attempted only when Cnds is not bypassed and both
                    ' participant IDs match the Cnds ID format. Otherwise linking goes straight to
                    ' confirmation.
                    If Not EditWoman.BypassCnds() AndAlso Regex.IsMatch(DuplicateIndividual.ParticipantID, EditWoman.CndsIdFormat) AndAlso Regex.IsMatch(PrimaryIndividual.ParticipantID, EditWoman.CndsIdFormat) Then
                        ' The link is confirmed and saved only after the merge succeeds. On
                        ' failure, the response message is replaced by the ReverseMerge text
                        ' naming the unmarked record, and nothing is linked.
                        Dim mergeResponse As Model.MergeCndsPersonResponse = Model.Individual.MergePersonInCnds(PrimaryIndividual.ParticipantID, DuplicateIndividual.ParticipantID, DuplicateIndividual.IndividualID)
                        If mergeResponse.IsSuccess Then
                            ContinueLinkingProcess()
                        Else
                            mergeResponse.Message = String.Format(StringTable.Participant.Cnds.MergeFunction.ReverseMerge, DuplicateIndividual.IndividualName, DuplicateIndividual.ParticipantID)
                            ShowMessageBox(mergeResponse.Message, "Merge Person", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                        End If
                    Else
                        ContinueLinkingProcess()
                    End If
                Else
                    ' Each rejected status shows its own message. A status not listed here shows
                    ' nothing, and no link is made.
                    If IndividualDuplicateLinkValidation.ValidationStatus = Model.DuplicateIndividualLinkValidationStatus.DuplicateIndividualExistedAsPrimary Then
                        ShowMessageBox(String.Format(StringTable.IndividualDuplicateLink.DuplicateIndividualExistedAsPrimary, PrimaryIndividual.IndividualName), StringTable.IndividualDuplicateLink.InvalidLinkTitle, MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    ElseIf IndividualDuplicateLinkValidation.ValidationStatus = Model.DuplicateIndividualLinkValidationStatus.PrimaryIndividualExistedAsDuplicate Then
                        ShowMessageBox(String.Format(StringTable.IndividualDuplicateLink.PrimaryIndividualExistedAsDuplicate, DuplicateIndividual.IndividualName), StringTable.IndividualDuplicateLink.InvalidLinkTitle, MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    ElseIf IndividualDuplicateLinkValidation.ValidationStatus = Model.DuplicateIndividualLinkValidationStatus.PrimaryIndividualLinked Then
                        ShowMessageBox(String.Format(StringTable.IndividualDuplicateLink.PrimaryIndividualExistedAsDuplicate, PrimaryIndividual.IndividualName), StringTable.IndividualDuplicateLink.InvalidLinkTitle, MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ContinueLinkingProcess()
        ' No link is made here. OnLinkConfirmation runs when the user answers the Yes/No prompt,
        ' and only a Yes answer proceeds.
        ShowMessageBox(StringTable.IndividualDuplicateLink.LinkConfirmationMessage, StringTable.IndividualDuplicateLink.LinkConfirmationTitle, System.Windows.MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnLinkConfirmation, False)
    End Sub

    Private Sub OnLinkConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = System.Windows.MessageBoxResult.Yes Then

            Dim newLink As New Model.DuplicateIndividualLink()

            With newLink
                ' Both IDs are read again from the flags at confirmation time. The single unmarked
                ' record becomes IndividualID and the marked one becomes DuplicateIndividualID.
                .IndividualID = m_DualParticipations.Single(Function(x) x.IsDuplicate = False).IndividualID
                .DuplicateIndividualID = m_DualParticipations.Single(Function(x) x.IsDuplicate = True).IndividualID

            End With
            ' The following steps run only if Add returns. The parent row is removed before
            ' navigating back, so the search list no longer shows the linked pair.
            newLink.Add()
            PostStatusMessage(StringTable.IndividualDuplicateLink.SuccessfullLinkMessage)
            RemoveActionedItemFromParent()
            NavigateBackToParent()
        End If
    End Sub

    Private Sub OnCancel(ByVal e As Object)
        NavigateBackToParent()
    End Sub

    Private Sub OnOpenCaseFile(ByVal e As Object)
        ' Navigates by view name through the event aggregator; no record data is passed along.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("CaseFileSearch")
    End Sub

    Public ReadOnly Property OpenCaseFileCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand((Sub(x) OnOpenCaseFile(x)), Function(x) SecurityManager.HasAccess(Model.SecurityFunction.DualParticipation_OpenCaseFile, True))
        End Get
    End Property

    Private Sub OnDisassociateConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = System.Windows.MessageBoxResult.Yes Then
            Dim disassociateRequest As New Model.DisassociateParticipant()
            With disassociateRequest
                ' Participant1 always supplies IndividualID. Participant2 is sent either as an
                ' other-state participant ID widened to Long or as an in-state individual ID,
                ' depending on IsOtherState.
                .IndividualID = m_Participant1.IndividualID

                If m_Participant2.IsOtherState Then
                    .DisassociateOtherStateParticipantID = CLng(m_Participant2.IndividualID)
                Else
                    .DisassociateIndividualID = m_Participant2.IndividualID
                End If
            End With
            ' Follows the same status message, parent-row removal and navigation sequence as a
            ' successful link.
            disassociateRequest.AddOrUpdate()
            PostStatusMessage(StringTable.Operations.SearchDualPartcipation.InformationalMessages.DisassociateSuccessful)
            RemoveActionedItemFromParent()
            NavigateBackToParent()
        End If
    End Sub

    Private Sub RemoveActionedItemFromParent()
        ' This method and NavigateBackToParent both do nothing when no SearchDualParticipation
        ' view model can be found. The cast assumes the view model found is of that type.
        If GetParentVM() IsNot Nothing Then
            CType(GetParentVM(), SearchDualParticipation).RemoveSelectedRow()
        End If
    End Sub

    Private Sub NavigateBackToParent()
        If GetParentVM() IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload() With {.View = "SearchDualParticipation", .ViewModel = GetParentVM()})
        End If
    End Sub

    Private Function GetParentVM() As ViewModelBase
        If ParentVM Is Nothing Then
            ' Looked up once and cached in ParentVM for later calls. The lookup returns the most
            ' recently used view model for the search view.
            ParentVM = NavigationManager.Current.GetMostRecentlyUsedViewModelForViewOfType("SearchDualParticipation")
        End If
        Return ParentVM
    End Function

    Private Sub OnDisassociate(ByVal e As Object)
        ' Prompts only when both records were loaded. The actual request is sent from
        ' OnDisassociateConfirmation.
        If DualParticipations.Count <> 0 Then
            ShowMessageBox(StringTable.Operations.SearchDualPartcipation.PromptMessages.DisassociateConfirmation, "Disassociate Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf Me.OnDisassociateConfirmation, False)
        End If
    End Sub

    Private Sub OnShowFamily(ByVal Value As Object)
        ' Takes the WIC ID from the command parameter. A null parameter or an unknown family does
        ' nothing.
        If Value IsNot Nothing Then
            Dim wicId As String = Value.ToString()
            Dim dummyFamily As Model.Family = Model.Family.GetFamily(wicId)
            If dummyFamily IsNot Nothing Then
                ' Both flags are set before the navigation manager is reinitialized and the family
                ' is published, so anything reacting to those events already sees them.
                SearchDualParticipation.AddDualParticipationToLeftNav = True
                dummyFamily.AddDualParticipationToLeftNav = True

                EventAggregatorservice.EventService.GetEvent(Of Events.InitializeNavigationManager).Publish(True)
                EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentFamilyEvent).Publish(dummyFamily)
                EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServicesNavigateEvent).Publish("FamilyView")
            End If

        End If

    End Sub

#End Region

#Region "Authorization"
    ''' <summary>
    ''' Starts as True but is always overwritten by GetAllowParticipantLinkingPermission, which both
    ''' constructors call.
    ''' </summary>
    Private m_AllowParticipantLinking As Boolean = True
    Private Sub GetAllowParticipantLinkingPermission()
        'Security Changes
        If Not EditWoman.BypassCnds() AndAlso Regex.IsMatch(m_Participant1.ParticipantID, EditWoman.CndsIdFormat) AndAlso Regex.IsMatch(m_Participant2.ParticipantID, EditWoman.CndsIdFormat) Then
            ' When Cnds is not bypassed and both IDs are in Cnds format, linking also needs update
            ' access to the Cnds merge function. This is the same condition under which OnLink
            ' merges the pair in Cnds.
            m_AllowParticipantLinking = SecurityManager.HasUpdateAccess(Model.SecurityFunction.ParticipantIndividualSearch, True) AndAlso SecurityManager.HasUpdateAccess(Model.SecurityFunction.AllowMergeCndsWomen, True)
        Else
            m_AllowParticipantLinking = SecurityManager.HasUpdateAccess(Model.SecurityFunction.ParticipantIndividualSearch, True)
        End If
    End Sub


#End Region

End Class
