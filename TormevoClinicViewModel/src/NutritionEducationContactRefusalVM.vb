' Backs a popup that records a refusal of a nutrition education class, either for the whole family
' or for checked members, and saves one contact with one refusal per person. IsFamilyRefused picks
' the mode. Its setter runs Initialize, which switches the panel flags and reloads today's
' contacts for the family's individual IDs into a Shared list. The OK command runs
' CheckPreSaveValidation first: it validates the date or the per-person rows, then compares the
' chosen people with those contacts. If anyone already refused or already took a class today, it
' clears the valid or class-taken flags and shows a message. The save methods go ahead only while
' those flags stay set; they then post a status message, raise OKRefusedButtonPressed and close
' the popup, while Cancel prompts based on the dirty flag.
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework.RuleEngine
Imports Tormevo.Model

Public Class NutritionEducationContactRefusalVM
    Inherits ViewModelBase

#Region "Declarations"

    ''' <summary>
    ''' Cleared by each successful save and by the cancel paths to close the popup.
    ''' </summary>
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' True records the refusal for all of IndividualList with one shared date, reason and comment;
    ''' False records it per checked row of NutritionalEducationRefuasalIndividualList.
    ''' </summary>
    Private m_IsFamilyRefused As Boolean
    Private m_IsFamilyVisible As Boolean
    Private m_IsIndvVisible As Boolean
    Private m_IndividualList As List(Of Individual) = New List(Of Individual)
    Private m_RefusalID As Integer
    Private m_RefusedDate As DateTime?
    Private m_ReasonID As Integer
    Private m_comment As String
    Private m_ClassRefusedReason As Lookup.NutritionalEducationRefusedReason
    Private m_SelectedIndividualRefusal As NutritionalEducationRefuasalIndividuals
    Private m_NutritionalEducationRefuasalIndividualList As New ObservableCollection(Of NutritionalEducationRefuasalIndividuals)
    Private m_IndividualName As String
    ''' <summary>
    ''' Set by Validate from the refused date and cleared by Initialize and by the already-refused
    ''' check; SaveFamilyRefusal requires it True.
    ''' </summary>
    Private m_IsFamilyValid As Boolean
    ''' <summary>
    ''' Set by OnCheckValidation from the rows and cleared by Initialize and by the already-refused
    ''' check; SaveIndividualRefusal requires it True.
    ''' </summary>
    Private m_IsIndividualValid As Boolean
    Private m_IsIndividualCountVisible As Boolean
    ''' <summary>
    ''' IDs of the individuals passed to the list constructor; Initialize queries today's contacts
    ''' with them, so this must be filled before IsFamilyRefused is first set.
    ''' </summary>
    Private _IndividualListIds As New List(Of Integer)
    ''' <summary>
    ''' Starts True so a save can proceed when there are no contacts today.
    ''' CheckingAlreadyClassTaken sets it False when a chosen person already has class details
    ''' today, and sets it back to True only when today's contacts exist and none of them match.
    ''' </summary>
    Private _IsFamilyAlreadyClassTaken As Boolean = True
    ''' <summary>
    ''' Individual-mode counterpart of _IsFamilyAlreadyClassTaken, checked by SaveIndividualRefusal.
    ''' </summary>
    Private _IsIndividualAlreadyClassTaken As Boolean = True
    ''' <summary>
    ''' Shared, so every instance reads and overwrites the same list; each Initialize call replaces
    ''' it with today's contacts for that instance's individual IDs.
    ''' </summary>
    Private Shared _ContactsByTodaysDate As List(Of NutritionEducationContact)
    ''' <summary>
    ''' Lets Cancel force the dirty prompt in individual mode while rows are checked. The
    ''' acknowledgement handlers of the already-refused and already-taken messages set it False;
    ''' after that, Cancel relies on PageIsDirty alone.
    ''' </summary>
    Private m_PageIsDirtyCheckForClassTakenORRefused As Boolean = True

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised after a successful family or individual save, just before the popup is closed.
    ''' </summary>
    Public Event OKRefusedButtonPressed()

#End Region

#Region "Properties"

    Public Property IsFamilyRefused As Boolean
        Get
            Return m_IsFamilyRefused
        End Get
        Set(value As Boolean)
            m_IsFamilyRefused = value
            ' Initialize runs on every assignment, even when the value is unchanged, so each set
            ' resets the panels, reloads today's contacts and clears PageIsDirty.
            Initialize()

            RaisePropertyChanged("IsFamilyRefused")
        End Set
    End Property

    Public Property IsFamilyVisible As Boolean
        Get
            Return m_IsFamilyVisible
        End Get
        Set(value As Boolean)
            m_IsFamilyVisible = value
            ' IsIndividualSelected depends on this flag, so its change is raised too.
            RaisePropertyChanged("IsFamilyVisible", "IsIndividualSelected")
        End Set
    End Property

    Public Property IsFamilyValid As Boolean
        Get
            Return m_IsFamilyValid
        End Get
        Set(value As Boolean)
            m_IsFamilyValid = value
            RaisePropertyChanged("IsFamilyValid")
        End Set
    End Property

    Public Property IsIndividualValid As Boolean
        Get
            Return m_IsIndividualValid
        End Get
        Set(value As Boolean)
            m_IsIndividualValid = value
            RaisePropertyChanged("IsIndividualValid")
        End Set
    End Property

    Public Property IsIndvVisible As Boolean
        Get
            Return m_IsIndvVisible
        End Get
        Set(value As Boolean)
            m_IsIndvVisible = value
            ' Showing the individual panel rebuilds the rows from IndividualList, which discards
            ' any earlier checks, dates and reasons in the rows.
            If value Then
                ListOfIndividuals()
            End If
            RaisePropertyChanged("IsIndvVisible")
        End Set
    End Property

    Public Property IndividualList As List(Of Individual)
        Get
            Return m_IndividualList
        End Get
        Set(value As List(Of Individual))
            m_IndividualList = value
            RaisePropertyChanged("IndividualList")
        End Set
    End Property

    Public Property RefusedDate As DateTime?
        Get
            Return m_RefusedDate
        End Get
        Set(value As DateTime?)
            ' Errors are cleared before the value is stored so that Validate judges the new value;
            ' in individual mode Validate adds nothing, so the date ends up without errors.
            ClearValidationErrors("RefusedDate")
            m_RefusedDate = value
            Validate("RefusedDate")

            ' Any date change marks the page dirty; the constructors and Initialize clear the flag
            ' afterwards because they set the date themselves.
            PageIsDirty = True
            RaisePropertyChanged("RefusedDate")
        End Set
    End Property

    Public Property Comment As String
        Get
            Return m_comment
        End Get
        Set(value As String)
            m_comment = value
            PageIsDirty = True
        End Set
    End Property

    Public Property ClassRefusedReason As Lookup.NutritionalEducationRefusedReason
        Get
            Return m_ClassRefusedReason
        End Get
        Set(value As Lookup.NutritionalEducationRefusedReason)
            m_ClassRefusedReason = value
            PageIsDirty = True
            RaisePropertyChanged("ClassRefusedReason")
        End Set
    End Property

    Public Property SelectedIndividualRefusal As NutritionalEducationRefuasalIndividuals
        Get
            Return m_SelectedIndividualRefusal
        End Get
        Set(value As NutritionalEducationRefuasalIndividuals)
            m_SelectedIndividualRefusal = value
            RaisePropertyChanged("SelectedIndividualRefusal")
        End Set
    End Property

    Public Property NutritionalEducationRefuasalIndividualList As ObservableCollection(Of NutritionalEducationRefuasalIndividuals)
        Get
            Return m_NutritionalEducationRefuasalIndividualList
        End Get
        Set(ByVal value As ObservableCollection(Of NutritionalEducationRefuasalIndividuals))
            m_NutritionalEducationRefuasalIndividualList = value
            RaisePropertyChanged("NutritionalEducationRefuasalIndividualList")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property RefusalID As Integer
        Get
            Return m_RefusalID
        End Get
        Set(value As Integer)
            m_RefusalID = value
        End Set
    End Property

    Public Property IndividualName As String
        Get
            Return m_IndividualName
        End Get
        Set(value As String)
            m_IndividualName = value
        End Set
    End Property

    Public Property IsIndividualCountVisible As Boolean
        Get
            Return m_IsIndividualCountVisible
        End Get
        Set(value As Boolean)
            m_IsIndividualCountVisible = value
            RaisePropertyChanged("IsIndividualCountVisible")
        End Set
    End Property

    Public ReadOnly Property IsIndividualSelected As Boolean
        Get
            ' In individual mode this is true once any row is checked; in family mode it is always
            ' true because every member is included.
            If IsFamilyVisible = False Then
                Return NutritionalEducationRefuasalIndividualList.Any(Function(c) c.Checked = True)
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property NutritionalEducationRefusedReasons As IList(Of Lookup.NutritionalEducationRefusedReason)
        Get
            ' Reasons come straight from the shared configuration list, with no filtering here.
            Return ConfigurationVM.NutritionalEducationRefusedReasons
        End Get
    End Property

#End Region

#Region "Construtor"

    ''' <summary>
    ''' The nutrition education page of the family open in Participant Services: its living members.
    ''' </summary>
    Public Sub New()
        ' Delegates so that the list constructor's setup runs on the open family's living
        ' individuals.
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily.LivingIndividuals)
    End Sub

    Public Sub New(individuals As List(Of Individual))
        m_IndividualList = individuals
        ' Get list of individuals in the family
        _IndividualListIds = m_IndividualList.Select(Function(_item) _item.ID).ToList()

        ' Setting the mode here runs Initialize, which needs _IndividualListIds from above; it
        ' also sets RefusedDate to today and validates it in family mode.
        IsFamilyRefused = True
        ' A single individual hides the count: 1 member gives False, 3 members give True.
        If m_IndividualList.Count = 1 Then
            IsIndividualCountVisible = False
        Else
            IsIndividualCountVisible = True
        End If
        ListenforErrorChanges = True
        RefusedDate = TormevoDate.Today
        ' The setters above mark the page dirty; clearing the flag here makes a freshly opened
        ' popup count as unchanged.
        PageIsDirty = False

        RaisePropertyChanged("IndividualList")
    End Sub

    ''' <summary>
    ''' Loads an existing refusal for display. IsFamilyRefused is never set here, so Initialize does
    ''' not run, IsFamilyVisible stays False, the RefusedDate assignment adds no validation errors,
    ''' and IndividualList stays the empty default.
    ''' </summary>
    Public Sub New(ObjNutritionEducationContactRefusal As NutritionEducationContactRefusal)
        RefusalID = ObjNutritionEducationContactRefusal.ID
        IndividualName = ObjNutritionEducationContactRefusal.Individual.FullName
        RefusedDate = ObjNutritionEducationContactRefusal.RefusedDate
        ' Wraps the record's refused reason in a new lookup instance for the reason selector.
        ClassRefusedReason = New Lookup.NutritionalEducationRefusedReason(ObjNutritionEducationContactRefusal.NutritionalEducationRefusedReason)
        Comment = ObjNutritionEducationContactRefusal.RefusedComment
        PageIsDirty = False
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Both branches clear the two valid flags first. Family mode shows the family panel, hides the
    ''' rows and resets the date to today; that re-runs Validate, so IsFamilyValid ends True because
    ''' today is not after today. Individual mode shows the rows, which rebuilds them.
    ''' </summary>
    Private Sub Initialize()
        If m_IsFamilyRefused = True Then
            IsFamilyVisible = True
            IsIndvVisible = False
            IsIndividualValid = False
            IsFamilyValid = False
            RefusedDate = TormevoDate.Today
        Else
            IsFamilyVisible = False
            IsIndvVisible = True
            IsIndividualValid = False
            IsFamilyValid = False
        End If

        _ContactsByTodaysDate = New List(Of NutritionEducationContact)
        ' Today's contacts for every family member, fetched with the "R" code as shown. The
        ' already-refused and already-taken checks read only this list, so it reflects the state
        ' at the last Initialize.
        _ContactsByTodaysDate = NutritionEducationContact.GetNutritionEducationContactByIndividualAndDate(_IndividualListIds, TormevoDate.Today.Date, "R")
        ' Clears the dirty flag that the RefusedDate assignment above may have set.
        PageIsDirty = False
        RaisePropertyChanged("IsFamilyVisible", "IsIndvVisible", "IsIndividualValid", "IsFamilyValid")
    End Sub

    Public ReadOnly Property OkRefusedCommand As ICommand
        Get
            ' Returns a new command object on each read, always bound to OnOkRefusedCommand.
            Return New RelayCommand(AddressOf OnOkRefusedCommand)
        End Get
    End Property

    Private Sub OnOkRefusedCommand(ByVal Param As Object)

        ' The mode flag alone chooses the save path.
        If IsFamilyRefused = True Then
            SaveFamilyRefusal()
        Else
            SaveIndividualRefusal()
        End If

    End Sub

    ''' <summary>
    ''' Validation runs first. The already-refused check clears IsFamilyValid and the already-taken
    ''' check clears _IsFamilyAlreadyClassTaken, so a match in either one skips the save entirely.
    ''' </summary>
    Private Sub SaveFamilyRefusal()

        CheckPreSaveValidation()
        If IsFamilyValid = True AndAlso _IsFamilyAlreadyClassTaken = True Then

            Dim lst_NutritionEducationContact As New List(Of NutritionEducationContact)
            ' One contact per member, each holding a single refusal with the shared date, comment
            ' and reason; for example, 3 members produce 3 contacts saved in one call.
            For Each f_Individual As Individual In IndividualList
                Dim objNutritionEducationContact As New NutritionEducationContact
                Dim objNutritionEducationContactRefusal As New NutritionEducationContactRefusal

                objNutritionEducationContact.IndividualID = f_Individual.ID
                objNutritionEducationContact.Individual = f_Individual
                objNutritionEducationContact.ContactStaffAppUser = AppUser.LoggedInUser
                ' The contact is dated today even when RefusedDate is earlier.
                objNutritionEducationContact.ContactDate = TormevoDate.Today

                objNutritionEducationContact.WasNutritionEducationOffered = True

                objNutritionEducationContactRefusal.RefusedDate = RefusedDate
                objNutritionEducationContactRefusal.RefusedComment = Comment
                ' A missing reason, or one with ID 0, leaves the refusal's reason ID unset.
                If ClassRefusedReason IsNot Nothing AndAlso ClassRefusedReason.ID > 0 Then
                    objNutritionEducationContactRefusal.NutritionalEducationRefusedReasonID = ClassRefusedReason.ID
                End If

                objNutritionEducationContact.NutritionEducationContactRefusals.Add(objNutritionEducationContactRefusal)

                lst_NutritionEducationContact.Add(objNutritionEducationContact)
            Next

            Dim objNutritionEducationContact1 As New NutritionEducationContact
            ' A fresh instance is used only to call the save for the whole list.
            objNutritionEducationContact1.SaveNutrionEducationContact(lst_NutritionEducationContact)

            PostStatusMessage(StringTable.NutritionalEducation.ClassStatus.RefusalFamilySave)
            RaiseEvent OKRefusedButtonPressed()
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Works like the family save but builds contacts from the checked rows, each with its own
    ''' date, comment and reason; unchecked rows are ignored.
    ''' </summary>
    Private Sub SaveIndividualRefusal()

        CheckPreSaveValidation()
        If IsIndividualValid = True AndAlso _IsIndividualAlreadyClassTaken = True Then

            ' With no checked row nothing is saved and the popup stays open, with no message.
            If NutritionalEducationRefuasalIndividualList.Any(Function(c) c.Checked = True) Then

                Dim lst_NutritionEducationContact As New List(Of NutritionEducationContact)

                For Each objIndividualRefusal As NutritionalEducationRefuasalIndividuals In NutritionalEducationRefuasalIndividualList

                    If objIndividualRefusal.Checked = True Then

                        Dim objNutritionEducationContact As New NutritionEducationContact
                        Dim objNutritionEducationContactRefusal As New NutritionEducationContactRefusal

                        objNutritionEducationContact.IndividualID = objIndividualRefusal.IndividualID
                        objNutritionEducationContact.Individual = objIndividualRefusal.Individual
                        objNutritionEducationContact.ContactStaffAppUser = AppUser.LoggedInUser
                        objNutritionEducationContact.ContactDate = TormevoDate.Today
                        objNutritionEducationContact.WasNutritionEducationOffered = True
                        objNutritionEducationContactRefusal.RefusedDate = objIndividualRefusal.RefusedDate
                        objNutritionEducationContactRefusal.RefusedComment = objIndividualRefusal.Comment
                        If objIndividualRefusal.ClassRefusedReason IsNot Nothing AndAlso objIndividualRefusal.ClassRefusedReason.ID > 0 Then
                            objNutritionEducationContactRefusal.NutritionalEducationRefusedReasonID = objIndividualRefusal.ClassRefusedReason.ID
                        End If

                        objNutritionEducationContact.NutritionEducationContactRefusals.Add(objNutritionEducationContactRefusal)

                        lst_NutritionEducationContact.Add(objNutritionEducationContact)
                    End If
                Next

                Dim objNutritionEducationContact1 As New NutritionEducationContact
                objNutritionEducationContact1.SaveNutrionEducationContact(lst_NutritionEducationContact)

                PostStatusMessage(StringTable.NutritionalEducation.ClassStatus.RefusalIndividualSave)
                RaiseEvent OKRefusedButtonPressed()
                ShowPopup = False
            End If
        End If
    End Sub

    Public ReadOnly Property CancelRefusedCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelRefusedCommand)
        End Get
    End Property

    ''' <summary>
    ''' In individual mode with a checked row, the page counts as dirty even if nothing else
    ''' changed, unless an already-refused or already-taken message was acknowledged. A dirty,
    ''' editable page asks Yes/No/Cancel; otherwise the popup closes at once.
    ''' </summary>
    Private Sub OnCancelRefusedCommand(param As Object)
        If m_PageIsDirtyCheckForClassTakenORRefused AndAlso IsFamilyRefused = False AndAlso IsIndividualSelected Then
            PageIsDirty = True
        End If
        If PageIsDirty = True AndAlso PageIsReadOnly = False Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation), False)
        Else
            ShowPopup = False
        End If
    End Sub

    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            ' Yes saves through the same command as OK. The dirty flag is cleared and the
            ' popup closed here only when the save closed the popup. Cancel leaves the popup
            ' open.
            OkRefusedCommand.Execute(Nothing)
            If ShowPopup = False Then
                PageIsDirty = False
                ShowPopup = False
            End If
        ElseIf Param.Result = MessageBoxResult.No Then
            PageIsDirty = False
            ShowPopup = False
        End If
    End Sub

#Region "Validation"

    ''' <summary>
    ''' Always clears this property's errors and the General errors, but checks only in family mode
    ''' and only for RefusedDate. A missing date, or one after today, is an error and clears
    ''' IsFamilyValid; for example, today passes and tomorrow fails.
    ''' </summary>
    Private Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)
        ClearValidationErrors("General")

        If IsFamilyVisible = True Then
            If String.Equals(propertyName, "RefusedDate") Then
                If Not m_RefusedDate.HasValue Then
                    AddValidationError(propertyName, StringTable.NutritionalEducation.ClassStatus.RequiredRefusedDate, MessageType.Erratum)
                    IsFamilyValid = False
                ElseIf (m_RefusedDate > TormevoDate.Today) Then
                    AddValidationError(propertyName, StringTable.NutritionalEducation.ClassStatus.NotgreaterRefusedDate, MessageType.Erratum)
                    IsFamilyValid = False
                Else
                    IsFamilyValid = True
                End If
            End If
            RaisePropertyChanged(propertyName)
        End If
    End Sub

#Region "Single Click Validation"

    ''' <summary>
    ''' Family mode checks the date and then every member of IndividualList. Individual mode
    ''' validates every row, then checks only the individuals in the checked rows.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        If IsFamilyVisible = True Then

            Validate("RefusedDate")
            ' Both checks run even when the date is invalid, and each can show its own message.
            CheckAlreadyRefused(m_IndividualList)
            CheckingAlreadyClassTaken(m_IndividualList)

        Else

            OnCheckValidation()
            Dim selectedIndividuals As List(Of Individual) = NutritionalEducationRefuasalIndividualList.Where(Function(_item) _item.Checked).Select(Function(_item) _item.Individual).ToList()
            CheckAlreadyRefused(selectedIndividuals)
            CheckingAlreadyClassTaken(selectedIndividuals)

        End If

    End Sub
    ''' <summary>
    ''' Matches today's contacts that carry at least one refusal against the given individuals by
    ''' ID. On any match it clears the current mode's valid flag and shows one message listing the
    ''' names; with no match it changes nothing.
    ''' </summary>
    Private Sub CheckAlreadyRefused(IndividualList As List(Of Individual))

        If _ContactsByTodaysDate IsNot Nothing AndAlso _ContactsByTodaysDate.Count > 0 Then
            Dim allAleadyRefusedClasses = _ContactsByTodaysDate.Where(Function(_item) _item.NutritionEducationContactRefusals.Count > 0).Select(Function(_item) _item).ToList()
            Dim filterAleadyRefusedClasses As New List(Of NutritionEducationContact)

            filterAleadyRefusedClasses = allAleadyRefusedClasses.Where(Function(_item) IndividualList.Any(Function(_I) _I.ID = _item.IndividualID)).ToList()

            ' The header is added first so it leads the text, and the set drops repeated names, so
            ' two refusals by one person list that name once.
            Dim individualNameList As New HashSet(Of String)()
            Dim sb As New StringBuilder()

            individualNameList.Add("Following list of Individual(s) already refused to take Nutrition Education class today:" + vbCrLf)
            If filterAleadyRefusedClasses.Count > 0 Then

                For Each item As NutritionEducationContact In filterAleadyRefusedClasses
                    individualNameList.Add(item.Individual.FullName)
                Next

                For Each item As String In individualNameList
                    sb.Append(item + vbCrLf)
                Next

                If IsFamilyRefused = True Then
                    IsFamilyValid = False
                Else
                    IsIndividualValid = False
                End If

                ShowMessageBox(sb.ToString(), "Information !", MessageBoxButton.OK, MessageBoxImage.Information, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnokConfirmation), False)
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acknowledging the message keeps the save blocked, clears the dirty flag and stops Cancel
    ''' from forcing the dirty prompt for the rest of this popup.
    ''' </summary>
    Private Sub OnokConfirmation(Param As MessageBoxButtonPressedEventArgs)

        If IsFamilyRefused = True Then
            IsFamilyValid = False
        Else
            IsIndividualValid = False
        End If
        PageIsDirty = False
        m_PageIsDirtyCheckForClassTakenORRefused = False
    End Sub

    ''' <summary>
    ''' Treats contacts with class details as classes already taken, matched by individual ID as in
    ''' CheckAlreadyRefused. A match clears the current mode's class-taken flag and lists the names,
    ''' no match sets the flag True, and with no contacts today the flag keeps its last value.
    ''' </summary>
    Private Sub CheckingAlreadyClassTaken(IndividualList As List(Of Individual))

        If _ContactsByTodaysDate IsNot Nothing AndAlso _ContactsByTodaysDate.Count > 0 Then
            Dim allAleadyRefusedClasses = _ContactsByTodaysDate.Where(Function(_item) _item.NutritionEducationContactDetails.Count > 0).Select(Function(_item) _item).ToList()
            Dim filterAleadyRefusedClasses As New List(Of NutritionEducationContact)

            filterAleadyRefusedClasses = allAleadyRefusedClasses.Where(Function(_item) IndividualList.Any(Function(_I) _I.ID = _item.IndividualID)).ToList()


            Dim individualNameList As New HashSet(Of String)()
            Dim sb As New StringBuilder()

            individualNameList.Add("Following list of Participant(s) have already taken Nutrition Education class today:" + vbCrLf)
            If filterAleadyRefusedClasses.Count > 0 Then

                For Each item As NutritionEducationContact In filterAleadyRefusedClasses
                    individualNameList.Add(item.Individual.FullName)
                Next

                For Each item As String In individualNameList
                    sb.Append(item + vbCrLf)
                Next

                If IsFamilyRefused = True Then
                    _IsFamilyAlreadyClassTaken = False
                Else
                    _IsIndividualAlreadyClassTaken = False
                End If

                ShowMessageBox(sb.ToString(), "Information !", MessageBoxButton.OK, MessageBoxImage.Question, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnokCheckingAlreadyClassTakenConfirmation), False)
                Exit Sub
            End If
            ' Reached only when today's contacts exist and none of the given individuals has class
            ' details.
            If IsFamilyRefused = True Then
                _IsFamilyAlreadyClassTaken = True
            Else
                _IsIndividualAlreadyClassTaken = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Has the same effects as OnokConfirmation, but on the class-taken flag instead of the valid
    ''' flag.
    ''' </summary>
    Private Sub OnokCheckingAlreadyClassTakenConfirmation(Param As MessageBoxButtonPressedEventArgs)

        If IsFamilyRefused = True Then
            _IsFamilyAlreadyClassTaken = False
        Else
            _IsIndividualAlreadyClassTaken = False
        End If
        PageIsDirty = False
        m_PageIsDirtyCheckForClassTakenORRefused = False
    End Sub


    ''' <summary>
    ''' Attached to each row's checked event by ListOfIndividuals so that bindings on
    ''' IsIndividualSelected refresh.
    ''' </summary>
    Public Sub OnSelectedIndividualChecked()
        RaisePropertyChanged("IsIndividualSelected")
    End Sub

    ''' <summary>
    ''' Starts valid and lets each row run its own pre-save validation; any invalid row makes the
    ''' whole set invalid, and an empty list stays valid. Every row is validated, whether checked or
    ''' not.
    ''' </summary>
    Public Sub OnCheckValidation()

        IsIndividualValid = True
        If NutritionalEducationRefuasalIndividualList.Count > 0 Then

            'refresh the Has Refusal Reason
            For Each item As NutritionalEducationRefuasalIndividuals In NutritionalEducationRefuasalIndividualList

                item.CheckPreSaveValidation()
                If item.IsValid = False Then
                    IsIndividualValid = False
                End If
            Next

        End If

    End Sub

    Public Sub ListOfIndividuals()

        ' Writes the field directly and raises the change once at the end instead of going through
        ' the setter.
        m_NutritionalEducationRefuasalIndividualList = New ObservableCollection(Of NutritionalEducationRefuasalIndividuals)()

        For Each objIndividual As Individual In IndividualList
            Dim objNutritionalEducationRefuasalIndividuals As NutritionalEducationRefuasalIndividuals = New NutritionalEducationRefuasalIndividuals(objIndividual)
            ' Each new row's checked event is routed to OnSelectedIndividualChecked.
            AddHandler objNutritionalEducationRefuasalIndividuals.OnSelectedIndividualChecked, AddressOf OnSelectedIndividualChecked
            m_NutritionalEducationRefuasalIndividualList.Add(objNutritionalEducationRefuasalIndividuals)
        Next

        RaisePropertyChanged("NutritionalEducationRefuasalIndividualList")
    End Sub

    ''' <summary>
    ''' Combines the page's own errors with each row's errors, in row order, so one error list
    ''' covers both levels.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim lst As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors

            For Each item As NutritionalEducationRefuasalIndividuals In NutritionalEducationRefuasalIndividualList
                lst = Enumerable.Concat(lst, item.ValidationErrors)
            Next

            Return lst
        End Get
    End Property

#End Region

#End Region

#End Region

End Class
