' Backs the screen for creating or editing one violation definition: its type, category,
' descriptions, review period, tip code, active flag and a list of penalties, one per occurrence.
' The constructor loads or creates the model, and InitializeProperties copies it into bindable
' properties. After that, user edits go through setters that mark the page dirty and raise change
' notifications for the flags that depend on them. Save validates every field, copies the
' properties and penalty view models back into the model, saves it and publishes a navigate-back
' event. Violation type 3 is treated as observation only, which clears penalties and skips the
' category and review period checks.
Imports Tormevo.Clinic.ViewModel.Birth
Imports System
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class ViolationDefinition
    Inherits ViewModelBase

    ''' <summary>
    ''' Raised only by ViewDetailsFinishedCommand, so a host showing this view read-only can close
    ''' it when OK is pressed.
    ''' </summary>
    Public Event OkPressed()

    ''' <summary>
    ''' Selects which rule Validate runs; live validation passes a single field, while a save passes
    ''' OnSave so that every field rule runs at once.
    ''' </summary>
    Private Enum UIFields
        SelectedViolationType
        Category
        ShortDescription
        Description
        ReviewPeriod
        TipCode
        AllowCmp
        OnSave 'used to denote fields are being checked in a save event rather than for live validation
    End Enum

#Region "Properties"

    ''' <summary>
    ''' The model being edited. It is a fresh object for a new violation (ID 0) and a reloaded copy
    ''' for an existing one, and OnSave replaces it with the updated instance.
    ''' </summary>
    Private m_ViolationModel As Model.Violation
    Private m_ViolationTypeList As ObservableCollection(Of ViolationType)
    Private m_SelectedViolationType As ViolationType

    ''' <summary>
    ''' The ID returned by GetNextViolationID for a new violation; it is used only to build
    ''' IdDisplay before the record is saved.
    ''' </summary>
    Private m_NextID As Int32
    Private m_IdDisplay As String
    Private m_ShortDescription As String
    Private m_Description As String
    Private m_ViolationCategory As String
    Private m_ReviewPeriod As Integer?
    Private m_ViolationPenalties As ObservableCollection(Of ViolationPenalty)
    Private m_IsViolationEditable As Boolean
    Private m_IsSanctionPointsImplemented As Boolean
    Private m_IsViewDetailsOkButtonVisible As Boolean
    Private m_IsActive As Boolean
    Private m_TipCode As String

#End Region


    ''' <summary>
    ''' Parameterless constructor that loads nothing, leaving the model, lists and properties unset.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Builds the editor for the given violation; only its ID is read, so any other values on the
    ''' passed object are ignored.
    ''' </summary>
    Public Sub New(ByVal Violation As Violation)

        Me.HelpLink = Help.Violation_Definitions

        'Load required arguments to presentation
        If Violation.ID = 0 Then
            m_ViolationModel = New Model.Violation
        Else
            m_ViolationModel = Model.Violation.GetViolation(Violation.ID)
        End If

        If m_ViolationModel Is Nothing Then
            Throw New Exception("Unable to load required Violation object.")
        End If

        ' Created before InitializeProperties so that message boxes are available as soon as any
        ' setter or command runs.
        Me.MessageBoxVM = New MessageBoxVM()

        InitializeProperties()

    End Sub

#Region "Commands"

    ''' <summary>
    ''' Each getter builds a new RelayCommand; Save is enabled only while the security manager
    ''' grants update access to this configuration action.
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(ApplicationAction.CFGVNNDL, True))
        End Get
    End Property

    ''' <summary>
    ''' Cancel has no CanExecute, so it stays enabled even for read-only users.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Add and Delete share ViolationDefinition_CanExecute and are disabled when the action is
    ''' read-only for the current user.
    ''' </summary>
    Public ReadOnly Property AddCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAdd, AddressOf ViolationDefinition_CanExecute)
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, AddressOf ViolationDefinition_CanExecute)
        End Get
    End Property

    ''' <summary>
    ''' Requires only view access, unlike Save, which requires update access.
    ''' </summary>
    Public ReadOnly Property ViewDetailsFinishedCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewDetailsFinished, Function() SecurityManager.HasAccess(ApplicationAction.CFGVNNDL, True))
        End Get
    End Property

#End Region

    Public Property ViolationTypeList() As ObservableCollection(Of ViolationType)
        Get
            Return m_ViolationTypeList
        End Get
        Set(ByVal value As ObservableCollection(Of ViolationType))
            m_ViolationTypeList = value
            RaisePropertyChanged(NameOf(ViolationTypeList))
        End Set
    End Property

    ''' <summary>
    ''' Changing the type drives several dependent values: the penalty list, the generated ID text,
    ''' whether a tip code is kept, and which type-specific flags the view re-reads.
    ''' </summary>
    Public Property SelectedViolationType() As ViolationType
        Get
            Return m_SelectedViolationType
        End Get
        Set(ByVal value As ViolationType)
            Dim previousViolationType As ViolationType = m_SelectedViolationType
            m_SelectedViolationType = value

            If value Is Nothing = False Then
                ' Choosing type 3 discards every penalty row, so switching away and back never
                ' restores the old rows.
                If value.ID = 3 Then
                    'if observation only, remove all violation penalties
                    ViolationPenalties = New ObservableCollection(Of ViolationPenalty)()
                ElseIf previousViolationType Is Nothing = False AndAlso
                       value.ID <> 3 AndAlso
                       previousViolationType.ID = 3 Then

                    Dim violationPenaltyVM As ViolationPenalty = New ViolationPenalty(Me)
                    ' Ensure the Occurrence is set to 1 for the default time.
                    violationPenaltyVM.Occurrence = 1
                    ViolationPenalties = New ObservableCollection(Of ViolationPenalty)()
                    ViolationPenalties.Add(violationPenaltyVM)
                End If

                ' The display ID is generated here only for an unsaved violation; saved ones get
                ' theirs in InitializeProperties from the type name.
                If m_ViolationModel.ID = 0 Then
                    Dim typeCharacter As String = String.Empty
                    Dim spacer As String = String.Empty

                    ' Type 1 gives the prefix F and type 2 gives S; any other type, including 3,
                    ' gets no prefix.
                    Select Case value.ID
                        Case 1
                            typeCharacter = "F"
                        Case 2
                            typeCharacter = "S"
                    End Select

                    ' PadLeft never truncates, so NextID 42 with type 2 gives S042, while NextID
                    ' 1234 gives S1234 either way.
                    If m_ViolationModel.ID < 1000 Then
                        spacer = m_NextID.ToString.PadLeft(3, "0")
                    Else
                        spacer = m_NextID.ToString()
                    End If

                    IdDisplay = typeCharacter + spacer
                End If
            Else
                If m_ViolationModel.ID = 0 Then
                    IdDisplay = String.Empty
                End If
            End If

            PageIsDirty = True
            ' Lists every derived property that depends on the type, so bindings to the
            ' observation-only and editability flags refresh together.
            RaisePropertyChanged(NameOf(SelectedViolationType), NameOf(IsNotObservationOnly), NameOf(IsObservationOnly), NameOf(IsNotObservationOnlyAndIsViolationEditable), NameOf(IdDisplay), NameOf(IsReasonForSanctionEditable))
            ' A tip code is kept only for type 1; clearing the type or choosing any other type
            ' sets it to Nothing, which also runs the tip code validation.
            If value Is Nothing OrElse value.ID <> 1 Then
                TipCode = Nothing
            End If
        End Set
    End Property


    ''' <summary>
    ''' Changes are announced only through this setter; InitializeProperties writes m_NextID
    ''' directly.
    ''' </summary>
    Public Property NextID() As Int32
        Get
            Return m_NextID
        End Get
        Set(ByVal value As Int32)
            m_NextID = value
            RaisePropertyChanged(NameOf(NextID))
        End Set
    End Property

    Public Property IdDisplay() As String
        Get
            Return m_IdDisplay
        End Get
        Set(ByVal value As String)
            m_IdDisplay = value
            RaisePropertyChanged(NameOf(IdDisplay))
        End Set
    End Property

    ''' <summary>
    ''' The plain text setters below mark the page dirty on every assignment, so
    ''' InitializeProperties must reset PageIsDirty after loading.
    ''' </summary>
    Public Property ShortDescription() As String
        Get
            Return m_ShortDescription
        End Get
        Set(ByVal value As String)
            m_ShortDescription = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(ShortDescription))
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(Description))
        End Set
    End Property

    Public Property ViolationCategory() As String
        Get
            Return m_ViolationCategory
        End Get
        Set(ByVal value As String)
            m_ViolationCategory = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(ViolationCategory))
        End Set
    End Property

    Public Property ReviewPeriod() As Integer?
        Get
            Return m_ReviewPeriod
        End Get
        Set(ByVal value As Integer?)
            m_ReviewPeriod = value
            PageIsDirty = True
            RaisePropertyChanged(NameOf(ReviewPeriod))
        End Set
    End Property

    ''' <summary>
    ''' Type 3 marks an observation-only violation; with no type selected this is False.
    ''' </summary>
    Public ReadOnly Property IsObservationOnly As Boolean
        Get
            If (Me.SelectedViolationType IsNot Nothing AndAlso Me.SelectedViolationType.ID = 3) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsNotObservationOnly As Boolean
        Get
            Return Not IsObservationOnly
        End Get
    End Property

    Public Property ViolationPenalties() As ObservableCollection(Of ViolationPenalty)
        Get
            Return m_ViolationPenalties
        End Get
        Set(ByVal value As ObservableCollection(Of ViolationPenalty))
            m_ViolationPenalties = value
            RaisePropertyChanged(NameOf(ViolationPenalties))
        End Set
    End Property

    ''' <summary>
    ''' Editability also decides which penalty rows show a delete button, so the buttons are
    ''' recomputed on every change.
    ''' </summary>
    Public Property IsViolationEditable() As Boolean
        Get
            Return m_IsViolationEditable
        End Get
        Set(ByVal value As Boolean)
            m_IsViolationEditable = value
            RaisePropertyChanged(NameOf(IsViolationEditable), NameOf(IsNotObservationOnlyAndIsViolationEditable), NameOf(IsReasonForSanctionEditable))
            UpdateIsDeleteButtonVisibleOnViolationPenalties()
        End Set
    End Property

    ''' <summary>
    ''' The reason-for-sanction field is editable only for an editable violation whose selected type
    ''' is 1.
    ''' </summary>
    Public ReadOnly Property IsReasonForSanctionEditable() As Boolean
        Get
            Return (m_IsViolationEditable = True AndAlso
                    m_SelectedViolationType IsNot Nothing AndAlso
                    m_SelectedViolationType.ID = 1)
        End Get
    End Property

    ''' <summary>
    ''' Hidden keeps the layout space reserved, unlike Collapsed, so the screen layout does not
    ''' shift when sanction points are off.
    ''' </summary>
    Public ReadOnly Property IsSanctionPointsImplementedVisibility As Visibility
        Get
            If IsSanctionPointsImplemented Then
                Return Visibility.Visible
            Else
                Return Visibility.Hidden
            End If
        End Get
    End Property

    Public Property IsSanctionPointsImplemented() As Boolean
        Get
            Return m_IsSanctionPointsImplemented
        End Get
        Set(ByVal value As Boolean)
            m_IsSanctionPointsImplemented = value
            RaisePropertyChanged(NameOf(IsSanctionPointsImplemented), NameOf(IsSanctionPointsImplementedVisibility))
        End Set
    End Property

    Public ReadOnly Property IsNotObservationOnlyAndIsViolationEditable As Boolean
        Get
            Return IsNotObservationOnly AndAlso IsViolationEditable
        End Get
    End Property

    Public Property IsViewDetailsOkButtonVisible() As Boolean
        Get
            Return m_IsViewDetailsOkButtonVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsViewDetailsOkButtonVisible = value
            RaisePropertyChanged(NameOf(IsViewDetailsOkButtonVisible), NameOf(IsViewDetailsOkButtonNotVisible))
        End Set
    End Property

    Public ReadOnly Property IsViewDetailsOkButtonNotVisible As Boolean
        Get
            Return Not IsViewDetailsOkButtonVisible
        End Get
    End Property

    Public Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(value As Boolean)
            m_IsActive = value
            RaisePropertyChanged(NameOf(IsActive))
        End Set
    End Property

    ''' <summary>
    ''' Assigning an equal value does nothing. Any change runs live tip code validation, which first
    ''' clears every current error.
    ''' </summary>
    Public Property TipCode() As String
        Get
            Return m_TipCode
        End Get
        Set(value As String)
            If m_TipCode <> value Then
                m_TipCode = value
                Validate(UIFields.TipCode)
                RaisePropertyChanged(NameOf(TipCode))
            End If
        End Set
    End Property
#Region "Methods"

    ''' <summary>
    ''' Copies the model into the bindable properties. Order matters: the type list must exist
    ''' before a type is selected, and the penalties are built after the type setter has possibly
    ''' replaced the collection.
    ''' </summary>
    Private Sub InitializeProperties()

        PopulateViolationTypeList()

        ' For a new violation the type stays unselected, so IdDisplay remains empty until the user
        ' chooses one.
        If m_ViolationModel.ID = 0 Then
            ' Set before ViolationPenalties exists; the delete-button update skips a Nothing list,
            ' so this order is allowed.
            IsViolationEditable = True
            ' The review period is prefilled from configuration only when that setting equals 2;
            ' otherwise it starts empty.
            If SystemConfiguration.Current.ViolationReviewPeriodDefinitionId = 2 Then
                ReviewPeriod = SystemConfiguration.Current.ReviewPeriodMonths
            End If
            m_ViolationModel.IsActive = True
            IsActive = True
            m_NextID = Model.Violation.GetNextViolationID()
        Else
            ShortDescription = m_ViolationModel.ShortDescription
            Description = m_ViolationModel.Description
            ' First throws if the stored type ID is not in the configured list. The previous type
            ' is Nothing here, so the setter does not seed a penalty row.
            SelectedViolationType = ViolationTypeList.Where(Function(_Item) _Item.ID = m_ViolationModel.ctViolationTypeID).First
            ViolationCategory = m_ViolationModel.Category
            ReviewPeriod = m_ViolationModel.ReviewPeriod
            'Can only edit when not being used by a Infraction, Convicted, or InWorkOrder
            IsViolationEditable = Not Model.Violation.GetIsViolationUsed(m_ViolationModel.ID)
            IsActive = m_ViolationModel.IsActive

            ' The prefix is the first letter of the type name, not the fixed F or S used for new
            ' records; an empty name gives no prefix.
            Dim typeCharacter As String = If(String.IsNullOrEmpty(SelectedViolationType.Name), String.Empty, SelectedViolationType.Name.Substring(0, 1))
            Dim spacer As String = String.Empty
            ' IDs below 1000 are zero-padded to three digits, so 7 becomes 007, while 1500 stays
            ' 1500.
            If m_ViolationModel.ID < 1000 Then
                spacer = m_ViolationModel.ID.ToString.PadLeft(3, "0")
            Else
                spacer = m_ViolationModel.ID.ToString()
            End If
            IdDisplay = typeCharacter + spacer

            ' Assigned after the type setter, which clears the tip code for types other than 1, so
            ' the stored value is restored whatever the type.
            TipCode = m_ViolationModel.TipCode
        End If

        ' Adds to the collection the type setter may already have created; if none exists, one is
        ' made.
        PopulateViolationPenalties()
        IsSanctionPointsImplemented = SystemConfiguration.Current.IsSanctionPoints
        ' Cancels the dirty flag raised by the setters above, so just opening the screen does not
        ' trigger the cancel prompt.
        PageIsDirty = False
    End Sub


    ''' <summary>
    ''' Wraps each configured lookup type in a view-model item in source order; DisplayOrder is
    ''' copied but not used for sorting here.
    ''' </summary>
    Private Sub PopulateViolationTypeList()

        Dim sourceList As IList(Of Model.Lookup.ViolationType) = Configuration.Current.ViolationTypes
        Me.ViolationTypeList = New ObservableCollection(Of ViolationType)
        Dim newViolationType As ViolationType

        For Each value As Model.Lookup.ViolationType In sourceList
            newViolationType = New ViolationType
            newViolationType.ID = value.ID
            newViolationType.Name = value.Name
            newViolationType.DisplayOrder = value.DisplayOrder
            Me.ViolationTypeList.Add(newViolationType)
        Next

    End Sub


    ''' <summary>
    ''' Wraps each model penalty in a view model linked back to this editor. An empty model list is
    ''' first seeded with one occurrence-1 penalty, which is also written back into the model.
    ''' </summary>
    Private Sub PopulateViolationPenalties()
        If (Me.ViolationPenalties Is Nothing) Then Me.ViolationPenalties = New ObservableCollection(Of ViolationPenalty)

        If (m_ViolationModel.ViolationPenalties Is Nothing) Then m_ViolationModel.ViolationPenalties = New List(Of Model.ViolationPenalty)
        Dim violationPenaltyVM As ViolationPenalty
        If (m_ViolationModel.ViolationPenalties.Count = 0) Then
            Dim violationPenaltyModel As Model.ViolationPenalty = New Model.ViolationPenalty()
            ' Ensure the Occurrence is set to 1 for the default time.
            violationPenaltyModel.Occurrence = 1

            Dim violationPenalties As List(Of Model.ViolationPenalty) = New List(Of Model.ViolationPenalty)
            violationPenalties.Add(violationPenaltyModel)
            m_ViolationModel.ViolationPenalties = violationPenalties
        End If
        ' Runs for every type, so a stored observation-only violation with no penalties still
        ' shows one seeded row.
        For Each violationPenalty As Model.ViolationPenalty In m_ViolationModel.ViolationPenalties
            violationPenaltyVM = New ViolationPenalty(violationPenalty, Me)
            Me.ViolationPenalties.Add(violationPenaltyVM)
        Next

        UpdateIsDeleteButtonVisibleOnViolationPenalties()
    End Sub

    ''' <summary>
    ''' Saves nothing when validation fails, leaving the errors shown. On success the page is marked
    ''' clean and navigation goes back whatever status Save returns; the success message appears
    ''' only for a status above 0.
    ''' </summary>
    Private Sub OnSave(ByVal value As Object)
        If Validate(UIFields.OnSave) Then
            ' SelectedViolationType is dereferenced inside; the OnSave validation has already
            ' rejected a missing type.
            m_ViolationModel = UpdateViolationModelFromVM(m_ViolationModel)
            ' Save the model.
            Dim recStatus As Int32 = m_ViolationModel.Save()
            PageIsDirty = False
            If recStatus > 0 Then
                PostStatusMessage(StringTable.VendorViolation.InformationalMessages.SaveSuccess, StatusMessageTypeEnum.Informational)
            End If
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(New ViolationDefinitions(False))
        End If
    End Sub

    ''' <summary>
    ''' A new row gets the next occurrence number; with occurrences 1 and 2 present, the added row
    ''' becomes 3.
    ''' </summary>
    Private Sub OnAdd(ByVal value As Object)
        If Me.ViolationPenalties Is Nothing Then Me.ViolationPenalties = New ObservableCollection(Of ViolationPenalty)
        Dim violationPenaltyVM As ViolationPenalty = New ViolationPenalty(Me)
        ' Set the occurrence based on the current ones held.
        If Me.ViolationPenalties.Count = 0 Then
            violationPenaltyVM.Occurrence = 1
        Else
            violationPenaltyVM.Occurrence = Me.ViolationPenalties.Select(Function(_Item) _Item.Occurrence).Max() + 1
        End If
        Me.ViolationPenalties.Add(violationPenaltyVM)
        PageIsDirty = True
        UpdateIsDeleteButtonVisibleOnViolationPenalties()
        RaisePropertyChanged(NameOf(ViolationPenalties))
    End Sub

    ''' <summary>
    ''' The clicked penalty is passed through the message box as its parameter, so the callback
    ''' knows which row to remove.
    ''' </summary>
    Private Sub OnDelete(ByVal value As Object)
        ShowMessageBox(StringTable.VendorViolation.PromptMessages.DeleteViolationPenaltyConfirmation, "Delete Violation Penalty Occurrence", MessageBoxButton.OkCancel, MessageBoxImage.Information, value, AddressOf OnDeleteMessageBoxOkCancel, False, False)
    End Sub

    ''' <summary>
    ''' Removes the row only on OK and only when the parameter is a penalty; remaining occurrences
    ''' are not renumbered.
    ''' </summary>
    Sub OnDeleteMessageBoxOkCancel(Param As MessageBoxButtonPressedEventArgs)
        Dim selectedPenalty As ViolationPenalty = DirectCast(Param.PassedParameter, ViolationPenalty)

        If (selectedPenalty Is Nothing = False) Then
            If Param.Result = MessageBoxResult.Ok Then
                Me.ViolationPenalties.Remove(selectedPenalty)
                PageIsDirty = True
                ' After removing the highest occurrence, the next highest becomes the one that can
                ' be deleted.
                UpdateIsDeleteButtonVisibleOnViolationPenalties()
                RaisePropertyChanged(NameOf(ViolationPenalties))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The prompt appears only for unsaved changes on an editable page; otherwise the code acts as
    ''' though No was chosen and leaves without saving.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If Me.PageIsDirty = True AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    ''' No discards the changes and goes back, Yes runs the full save (which goes back only if
    ''' valid), and Cancel stays on the page.
    ''' </summary>
    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)

        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            Me.PageIsDirty = False
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(New ViolationDefinitions(False))
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        End If

    End Sub

    Private Sub OnViewDetailsFinished(ByVal value As Object)
        RaiseEvent OkPressed()
    End Sub

    ''' <summary>
    ''' Writes every edited property into the given model and replaces its penalty list with the
    ''' models behind the current rows, stamping each with the ID of m_ViolationModel.
    ''' </summary>
    Private Function UpdateViolationModelFromVM(ViolationModel As Model.Violation) As Model.Violation
        ViolationModel.ctViolationTypeID = SelectedViolationType.ID
        ViolationModel.Category = ViolationCategory
        ViolationModel.ShortDescription = ShortDescription
        ViolationModel.Description = Description
        ViolationModel.ReviewPeriod = ReviewPeriod
        ViolationModel.IsActive = IsActive
        ViolationModel.TipCode = TipCode

        ' Update the violation penalties.
        Dim violationPenalties As List(Of Model.ViolationPenalty) = New List(Of Model.ViolationPenalty)
        Dim violationPenaltyModel As Model.ViolationPenalty
        For Each violationPenalty As ViolationPenalty In Me.ViolationPenalties
            violationPenaltyModel = violationPenalty.Model
            violationPenaltyModel.ViolationID = m_ViolationModel.ID
            violationPenalties.Add(violationPenaltyModel)
        Next
        ViolationModel.ViolationPenalties = violationPenalties

        Return ViolationModel
    End Function

    ''' <summary>
    ''' Only the highest occurrence can be deleted, and only when the violation is editable and that
    ''' occurrence is above 1. With rows 1, 2 and 3 only row 3 shows the button; a lone row 1 never
    ''' does.
    ''' </summary>
    Private Sub UpdateIsDeleteButtonVisibleOnViolationPenalties()
        If (Me.ViolationPenalties IsNot Nothing AndAlso Me.ViolationPenalties.Count > 0) Then
            Dim maxOccurrence As Integer = 0
            ' When not editable the maximum stays 0, but the editable check in the loop already
            ' hides every button.
            If Me.IsViolationEditable Then maxOccurrence = Me.ViolationPenalties.Select(Function(_Item) _Item.Occurrence).Max()
            For Each violationPenalty As ViolationPenalty In Me.ViolationPenalties
                If violationPenalty.Occurrence = maxOccurrence AndAlso Me.IsViolationEditable AndAlso violationPenalty.Occurrence <> 1 Then
                    violationPenalty.IsDeleteButtonVisible = True
                Else
                    violationPenalty.IsDeleteButtonVisible = False
                End If
            Next
        End If
    End Sub

    Private Function Validate(PropertyName As UIFields) As Boolean

        ' Every validation first wipes all errors. Live validation then rechecks that field
        ' and the penalty rules; a save rechecks every field.
        ClearAllValidationErrors()

        ' A missing type, or one with ID 0, counts as unselected.
        If (PropertyName = UIFields.SelectedViolationType OrElse PropertyName = UIFields.OnSave) _
            AndAlso (Me.SelectedViolationType Is Nothing OrElse Me.SelectedViolationType.ID = 0) Then

            AddValidationError("SelectedViolationType", StringTable.VendorViolation.ValidationErrorMessages.RequiredViolationDefinitionType, MessageType.Erratum)
            RaisePropertyChanged("SelectedViolationType")

        End If

        ' The category and review period rules are skipped for observation-only type 3, since
        ' those violations carry no penalties.
        If (PropertyName = UIFields.Category OrElse PropertyName = UIFields.OnSave) _
            AndAlso Not Me.IsObservationOnly Then

            If String.IsNullOrEmpty(Me.ViolationCategory) Then
                AddValidationError("ViolationCategory", StringTable.VendorViolation.ValidationErrorMessages.RequiredViolationDefinitionCategory, MessageType.Erratum)
                RaisePropertyChanged("ViolationCategory")
            End If

        End If

        If (PropertyName = UIFields.ShortDescription OrElse PropertyName = UIFields.OnSave) _
            AndAlso String.IsNullOrEmpty(Me.ShortDescription) Then

            AddValidationError("ShortDescription", StringTable.VendorViolation.ValidationErrorMessages.RequiredViolationDefinitionShortDescription, MessageType.Erratum)
            RaisePropertyChanged("ShortDescription")

        End If

        If (PropertyName = UIFields.Description OrElse PropertyName = UIFields.OnSave) _
            AndAlso String.IsNullOrEmpty(Me.Description) Then

            AddValidationError("Description", StringTable.VendorViolation.ValidationErrorMessages.RequiredViolationDefinitionDescription, MessageType.Erratum)
            RaisePropertyChanged("Description")

        End If

        If (PropertyName = UIFields.ReviewPeriod OrElse PropertyName = UIFields.OnSave) _
            AndAlso Not Me.IsObservationOnly Then

            ' A review period must be present and at least 1; 0 or a negative value fails.
            If Not Me.ReviewPeriod.HasValue OrElse Me.ReviewPeriod < 1 Then
                AddValidationError("ReviewPeriod", StringTable.VendorViolation.ValidationErrorMessages.RequiredViolationDefinitionReviewPeriod, MessageType.Erratum)
                RaisePropertyChanged("ReviewPeriod")
            End If

        End If

        If (PropertyName = UIFields.TipCode OrElse PropertyName = UIFields.OnSave) Then
            ClearValidationErrors("TipCode")
            ' A tip code is optional; when present it must be one of the listed codes, compared as
            ' whole strings.
            If Not String.IsNullOrEmpty(Me.TipCode) AndAlso Me.TipCode.IsNotIn({"T", "A", "I", "O", "R", "F", "C", "U", "SNAP"}) Then
                AddValidationError("TipCode", StringTable.VendorViolation.ValidationErrorMessages.RequiredTipCode, MessageType.Erratum)
            End If
        End If

        ' Penalty rules run on every validation pass, whatever field triggered it. Each failing
        ' row adds its own error message, labelled with the row's occurrence.
        If (Me.ViolationPenalties IsNot Nothing) Then
            ClearValidationErrors("Sanction Points")
            ClearValidationErrors("Administrative Fine")
            ClearValidationErrors("Disqualification Period")
            ClearValidationErrors("Allow CMP")
            For Each violationPenalty In Me.ViolationPenalties
                If violationPenalty.SanctionRequired And Not violationPenalty.SanctionPoints.HasValue Then
                    AddValidationError("Sanction Points", "Sanction Points Required for " + violationPenalty.OccurrenceLabel, MessageType.Erratum)
                End If
                If (violationPenalty.AdministrativeFineRequired And Not violationPenalty.Fine.HasValue) Then
                    AddValidationError("Administrative Fine", "Administrative Fine Required for " + violationPenalty.OccurrenceLabel, MessageType.Erratum)
                End If
                If violationPenalty.DisqualificationPeriodRequired And Not violationPenalty.DisqualificationPeriod.HasValue Then
                    AddValidationError("Disqualification Period", "Disqualification Period Required for " + violationPenalty.OccurrenceLabel, MessageType.Erratum)
                End If
                ' A row cannot both require an administrative fine and allow CMP.
                If violationPenalty.AdministrativeFineRequired AndAlso violationPenalty.IsAllowCMP Then
                    AddValidationError("Allow CMP", "Administrative Fine and Allow CMP cannot be selected for " + violationPenalty.OccurrenceLabel, MessageType.Erratum)
                End If
            Next
        End If

        ' The result counts the errors found in this pass.
        If ValidationErrors.Count() = 0 Then
            Me.IsValidationErrorSummaryVisible = False
            Return True
        Else
            Me.IsValidationErrorSummaryVisible = True
            Return False
        End If

    End Function

    ''' <summary>
    ''' Add and Delete are enabled unless the security manager reports this configuration action as
    ''' read-only.
    ''' </summary>
    Private Function ViolationDefinition_CanExecute(ByVal sender As Object) As Boolean
        Return Not SecurityManager.IsReadOnly(ApplicationAction.CFGVNNDL, False)
    End Function
#End Region

End Class

''' <summary>
''' A plain lookup item copied from configuration; its setters raise no change notifications, so
''' edits after loading are not seen by bindings.
''' </summary>
Public Class ViolationType
    Inherits ViewModelBase

    Private m_ID As Integer
    Private m_Name As String
    Private m_DisplayOrder As Integer

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Public Property DisplayOrder() As Integer
        Get
            Return m_DisplayOrder
        End Get
        Set(value As Integer)
            m_DisplayOrder = value
        End Set
    End Property
End Class
