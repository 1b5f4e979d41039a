' Drives a popup that lets the user pick one of a woman's pregnancy outcomes and link it to the
' current child. The constructor wraps each non-null outcome and preselects the first.
' SelectedOutcome keeps a validation error in place while it is Nothing. Link applies the choice
' to the navigation manager's current individual and application, publishes
' UpdateCurrentApplicantEvent, closes the popup and publishes one of two show-popup events with
' True. The IsForHealth flag given at construction picks which event is used. Cancelling publishes
' that same event with False. LinkChildPregnancyOutcomeVM supplies each outcome's display text.
Imports Tormevo.Framework.Navigation
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class LinkChildToWomanControlVM
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Shared, so every instance sees one value, and each construction overwrites it.
    ''' </summary>
    Private Shared m_Child As Child
    Private m_PregnancyOutcomes As New List(Of LinkChildPregnancyOutcomeVM)

    Private m_Woman As Tormevo.Model.Woman
    Private m_SelectedOutcome As LinkChildPregnancyOutcomeVM
    ''' <summary>
    ''' True selects the child health popup event and False selects the lab view event, both in Link
    ''' and on cancel.
    ''' </summary>
    Private m_IsInitialisedForHealth As Boolean
    ''' <summary>
    ''' POList itself must not be Nothing, but Nothing entries are skipped. With no outcomes, the
    ''' selection stays Nothing and a save only raises the validation error.
    ''' </summary>
    Public Sub New(Child As Child, Woman As Woman, POList As List(Of Model.PregnancyOutcome), IsForHealth As Boolean)
        m_Child = Child
        m_Woman = Woman
        m_IsInitialisedForHealth = IsForHealth
        For Each PregOutcome In POList
            If Not PregOutcome Is Nothing Then
                Dim pregnancyOutcome As New LinkChildPregnancyOutcomeVM(PregOutcome)
                PregnancyOutcomes.Add(pregnancyOutcome)
            End If
        Next
        If PregnancyOutcomes.Count > 0 Then
            ' The field is set directly instead of through the property, so construction does not
            ' clear or add errors, mark the page dirty, or raise a notification.
            m_SelectedOutcome = PregnancyOutcomes(0)
        End If
        PageIsDirty = False ' To prevent these screens from blocking nav events
    End Sub

    Public Property PregnancyOutcomes As List(Of LinkChildPregnancyOutcomeVM)
        Get
            Return Me.m_PregnancyOutcomes
        End Get
        Set(value As List(Of LinkChildPregnancyOutcomeVM))
            m_PregnancyOutcomes = value
            Me.RaisePropertyChanged("PregnancyOutcomes")
        End Set
    End Property

    Public Property SelectedOutcome As LinkChildPregnancyOutcomeVM
        Get
            Return m_SelectedOutcome
        End Get
        Set(ByVal value As LinkChildPregnancyOutcomeVM)
            ' The error is cleared on every assignment and added back only for Nothing, so it
            ' always reflects the current value. Any assignment, even of the same value, marks the
            ' page dirty.
            ClearValidationErrors("SelectedOutcome")
            m_SelectedOutcome = value
            If value Is Nothing Then
                Me.AddValidationError("SelectedOutcome", StringTable.PregnancyOutcome.ValidationErrorMessages.SelectedPregnancyOutcome, MessageType.Erratum)

            End If
            Me.PageIsDirty = True
            Me.RaisePropertyChanged("SelectedOutcome")
        End Set
    End Property

    Public ReadOnly Property MotherName As String
        Get
            Return m_Woman.FullName
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' The command can execute only while the page is not read-only, and each read builds a
            ' new instance.
            Return New RelayCommand(AddressOf Link, Function() Not PageIsReadOnly)
        End Get
    End Property

    Private Sub Link(p As Object)
        ClearValidationErrors("SelectedOutcome")
        If Not SelectedOutcome Is Nothing Then
            ' The link is made on the navigation manager's current individual, not on the child
            ' passed to the constructor, and the cast throws if that individual is not a Child.
            ' The outcome is then added or updated on the current application, and the individual
            ' is published so listeners refresh.
            CType(ParticipantServicesNavigationManager.Current.CurrentIndividual, Tormevo.Model.Child).LinkPregnancyOutcome(SelectedOutcome.PregnancyOutcome)

            ParticipantServicesNavigationManager.Current.CurrentApplication.AddOrUpdatePregnancyOutcome(SelectedOutcome.PregnancyOutcome)
            EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(ParticipantServicesNavigationManager.Current.CurrentIndividual)
            Me.ShowPopup = False
            ' The two tests are mutually exclusive, so exactly one event is published with True.
            If m_IsInitialisedForHealth Then
                EventAggregatorservice.EventService.GetEvent(Of LinkChildToWomanShowPopUpChangedCHildHealth).Publish(True)
            End If
            If Not m_IsInitialisedForHealth Then
                EventAggregatorservice.EventService.GetEvent(Of LinkChildToWomanShowPopUpChangedLabView).Publish(True)
            End If
        Else
            ' With no selection, the error is re-added and the notification is raised so the view
            ' shows it, and the popup stays open.
            Me.AddValidationError("SelectedOutcome", StringTable.PregnancyOutcome.ValidationErrorMessages.SelectedPregnancyOutcome, MessageType.Erratum)
            Me.RaisePropertyChanged("SelectedOutcome")
        End If
    End Sub

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")

        End Set
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(param As Object)
        ' Here any SelectedOutcome assignment counts as dirty, not a computed check.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            ' Yes saves through Link, and with nothing selected the popup stays open showing the
            ' error.
            Link(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ' No closes the popup and publishes False on the event chosen at construction, while
            ' Cancel does nothing.
            ShowPopup = False
            If m_IsInitialisedForHealth Then
                EventAggregatorservice.EventService.GetEvent(Of LinkChildToWomanShowPopUpChangedCHildHealth).Publish(False)
            End If
            If Not m_IsInitialisedForHealth Then
                EventAggregatorservice.EventService.GetEvent(Of LinkChildToWomanShowPopUpChangedLabView).Publish(False)
            End If
        End If
    End Sub

End Class

Public Class LinkChildPregnancyOutcomeVM
    Private m_PregnancyOutcome As Tormevo.Model.PregnancyOutcome
    Sub New(PregnancyOutcome As Tormevo.Model.PregnancyOutcome)
        Me.m_PregnancyOutcome = PregnancyOutcome
    End Sub

    Public ReadOnly Property PregnancyOutcome As Model.PregnancyOutcome
        Get
            Return Me.m_PregnancyOutcome
        End Get
    End Property

    Public ReadOnly Property Display As String
        Get
            ' Joins the birth result name, weight and length with backslash separators. For
            ' example, a result named R with 7 lb 8 oz and 1 ft 8 in gives "R \ 7 lbs 8 oz \ 1 ft
            ' 8 in " with a trailing space. A missing weight or length leaves its numbers blank
            ' but keeps the unit words. PregnancyBirthResult is not checked for Nothing.
            Dim res As String = Me.m_PregnancyOutcome.PregnancyBirthResult.Name & " " & Chr(92) & " " & If(Not Me.m_PregnancyOutcome.BirthWeight Is Nothing, (Me.m_PregnancyOutcome.BirthWeight.Pounds).ToString, String.Empty) & " lbs " &
                If(Not Me.m_PregnancyOutcome.BirthWeight Is Nothing, (Me.m_PregnancyOutcome.BirthWeight.Ounces).ToString, String.Empty) & " oz" & " " & Chr(92) & " " & If(Not Me.m_PregnancyOutcome.BirthLength Is Nothing, (Me.m_PregnancyOutcome.BirthLength.Feet).ToString, String.Empty) & " ft " & If(Not Me.m_PregnancyOutcome.BirthLength Is Nothing, (Me.m_PregnancyOutcome.BirthLength.Inches).ToString, String.Empty) & " in "
            Return res
        End Get
    End Property

End Class
