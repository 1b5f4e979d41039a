' View model for a popup that cancels a chosen set of future appointments. The constructor sorts
' the given appointments by date and start time, builds one selectable Appointment item per entry,
' preselects those on the chosen date and subscribes to each item's SelectionChanged. Selection
' changes keep the select-all flag in step and recheck the at-least-one rule. Saving requires a
' cancel reason and at least one selected item, then raises the save event so listeners do the
' actual cancelling. Closing asks for confirmation when the page is dirty.
Imports System.Linq
Imports System.Windows.Input
Imports System.Collections.Generic
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Model.Clinic
Imports Tormevo.Model.Lookup

Public Class CancelFutureAppointments
    Inherits ViewModelBase

#Region "Events"

    ''' <summary>
    ''' Raised only from OnSave, and only after both validation rules pass.
    ''' </summary>
    Public Event OnCancelFutureAppointmentSave()

    ''' <summary>
    ''' Raised to close without saving: directly when nothing changed, on No, or on Yes after a save
    ''' that left the view model valid.
    ''' </summary>
    Public Event OnCancelFutureAppointmentCancel()

#End Region

#Region "Variables"

    Private m_CancelAppointmentShowPopup As Boolean

    ''' <summary>
    ''' Sorted model list; m_Appointments holds selectable items built from it in the same order.
    ''' </summary>
    Private m_AppointmentList As List(Of Model.Appointment)

    Private m_Appointments As List(Of Appointment)

    Private m_SelectedAppointmentCancelReason As ViewModel.Lookup.AppointmentCancelReason

    Private m_SelectAllAppointment As Boolean

#End Region

#Region "Properties"

    Public Property CancelAppointmentShowPopup() As Boolean
        Get
            Return m_CancelAppointmentShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_CancelAppointmentShowPopup = value
            RaisePropertyChanged("CancelAppointmentShowPopup")
        End Set
    End Property

    Public ReadOnly Property AppointmentList() As List(Of Model.Appointment)
        Get
            Return m_AppointmentList
        End Get
    End Property

    Public Property Appointments() As List(Of Appointment)
        Get
            Return m_Appointments
        End Get
        Set(value As List(Of Appointment))
            m_Appointments = value
            RaisePropertyChanged("Appointments")
        End Set
    End Property

    Public Property SelectedAppointmentCancelReason() As ViewModel.Lookup.AppointmentCancelReason
        Get
            Return m_SelectedAppointmentCancelReason
        End Get
        Set(ByVal value As ViewModel.Lookup.AppointmentCancelReason)
            m_SelectedAppointmentCancelReason = value
            ' Picking a reason marks the page dirty so closing prompts for confirmation, and
            ' revalidates at once so a missing-reason error clears.
            PageIsDirty = True
            Validate("SelectedAppointmentCancelReason")
            RaisePropertyChanged("SelectedAppointmentCancelReason")
        End Set
    End Property

    Public Property SelectAllAppointment() As Boolean
        Get
            Return m_SelectAllAppointment
        End Get
        Set(ByVal value As Boolean)
            ' Overwrites every item's selection in either direction, so individual picks are lost
            ' when the flag is toggled.
            m_SelectAllAppointment = value
            If m_SelectAllAppointment = True Then
                For Each EachAppointment In Appointments
                    EachAppointment.IsSelected = True
                Next
            Else
                For Each EachAppointment In Appointments
                    EachAppointment.IsSelected = False
                Next
            End If
            RaisePropertyChanged("SelectAllAppointment")
        End Set
    End Property

    Public ReadOnly Property AppointmentCancelReasons() As IList(Of ViewModel.Lookup.AppointmentCancelReason)
        Get
            ' Filters the shared configuration list to reasons flagged for clinic use and active,
            ' building a new list on each read.
            Return ConfigurationVM.AppointmentCancelReasons.Where(Function(_CR) _CR.AppointmentCancelReasonModel.IsClinic AndAlso _CR.AppointmentCancelReasonModel.IsActive).ToList
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal FutureAppointmentList As List(Of Model.Appointment), ByVal SelectedDate As Date)
        ' Orders by date, then start time: two appointments on one day at 14:00 and 09:00 list the
        ' 09:00 one first.
        m_AppointmentList = FutureAppointmentList.OrderBy(Function(_FA) _FA.ScheduledDate).ThenBy(Function(_FA) _FA.ScheduledStartTime).Select(Function(_FA) _FA).ToList
        m_Appointments = New List(Of Appointment)
        For Each eachAppointment In m_AppointmentList
            Dim newAppointment As New Appointment(eachAppointment)
            ' Exact Date comparison, so only entries whose ScheduledDate equals SelectedDate,
            ' including any time part, start selected.
            If eachAppointment.ScheduledDate = SelectedDate Then
                newAppointment.IsSelected = True
            End If
            ' This handler keeps the select-all flag and the at-least-one validation current as
            ' items are ticked.
            AddHandler newAppointment.SelectionChanged, AddressOf OnSelectionChanged
            m_Appointments.Add(newAppointment)
        Next
        RaisePropertyChanged("CancelFutureAppointmentVM")
    End Sub

#End Region

#Region "Selection Changed"

    Private Sub OnSelectionChanged()
        PageIsDirty = True
        ' All returns True on an empty list, so with no appointments the select-all box shows
        ' checked.
        If Appointments.All(Function(_Item) _Item.IsSelected) Then
            ' Writes the field rather than the property so the items' selections are not
            ' reapplied; the change is raised below.
            m_SelectAllAppointment = True
        Else
            m_SelectAllAppointment = False
        End If
        RaisePropertyChanged("SelectAllAppointment")
        ClearValidationErrors("AtleastSelectOne")
        Validate("AtleastSelectOne")
        ' The summary stays visible while any error remains, including a missing cancel reason.
        UpdateValidationErrorSummary()
    End Sub

    Private Sub UpdateValidationErrorSummary()
        If ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
        Else
            IsValidationErrorSummaryVisible = False
        End If
    End Sub


#End Region


#Region "Commands"

    Public ReadOnly Property CancelFutureAppointmentSaveCommand() As ICommand
        Get
            ' A new command is created on every read; OnCancelConfirmation runs OnSave through
            ' one.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Save"
    Private Sub OnSave(ByVal NavigateTo As Object)
        ' The reason is checked only if it has never been validated, while the selection rule is
        ' always rechecked before IsValid is read.
        CheckPreSaveValidation()
        Validate("AtleastSelectOne")
        If Me.IsValid Then
            RaiseEvent OnCancelFutureAppointmentSave()
        End If
        UpdateValidationErrorSummary()
    End Sub

#End Region

#Region "Cancel"

    Private Sub OnCancel(ByVal NavigateTo As Object)
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage,
                        "Confirm Save",
                        MessageBoxButton.YesNoCancel,
                        MessageBoxImage.Exclamation,
                        AddressOf OnCancelConfirmation,
                        False)
        Else
            RaiseEvent OnCancelFutureAppointmentCancel()
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            ' Yes attempts the save; the popup closes only when it succeeded, so a valid save
            ' raises both the save and the close events.
            CancelFutureAppointmentSaveCommand.Execute(Nothing)
            If Me.IsValid Then
                RaiseEvent OnCancelFutureAppointmentCancel()
            End If
        ElseIf Param.Result = MessageBoxResult.No Then
            RaiseEvent OnCancelFutureAppointmentCancel()
        End If
    End Sub

#End Region

#Region "Validation"

    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("SelectedAppointmentCancelReason") Then
            Validate("SelectedAppointmentCancelReason")
        End If
    End Sub

    ''' <summary>
    ''' Clears the key's errors before rechecking so each call reflects current state;
    ''' "AtleastSelectOne" is an error key, not a property.
    ''' </summary>
    Private Sub Validate(ByVal PropertyName As String)
        ClearValidationErrors(PropertyName)
        Select Case PropertyName
            Case "SelectedAppointmentCancelReason"
                If m_SelectedAppointmentCancelReason Is Nothing Then
                    AddValidationError("SelectedAppointmentCancelReason", StringTable.Appointment.Scheduling.ValidationErrorMessages.AppointmentCancellationReasonRequired, MessageType.Erratum)
                End If
            Case "AtleastSelectOne"
                If Not Appointments.Any(Function(_TS) _TS.IsSelected) Then
                    AddValidationError("AtleastSelectOne", StringTable.Appointment.Scheduling.CancelAppointments.ValidationErrorMessages.AtleastSelectOne, MessageType.Erratum)
                End If
        End Select
        RaisePropertyChanged(PropertyName)
    End Sub

#End Region

End Class
