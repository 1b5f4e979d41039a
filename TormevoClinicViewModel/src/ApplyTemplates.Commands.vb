' Supplies the Apply Templates screen's cancel and history commands, month navigation and conflict
' check. Cancel publishes a navigate-back event, and history publishes a navigation event named
' "ApplyTemplateHistory". A month change resolves to the first day of a month and is passed to
' UpdateSelectedDate. CheckForConflicts combines the clinic, selected template type, option and
' template, the date range, m_SelectedDates and the preview flag, and stores the result in
' m_Conflicts.
Option Strict On
Imports System.Reflection
Imports System.Windows.Input
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.Services
Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Lookup

Partial Public Class ApplyTemplates
    Inherits CalendarViewModelBase(Of ClinicCalendarTaskContext)
    Implements ISavable

    Private m_CurrentClinicID As Integer
    Private m_Conflicts As List(Of MasterCalendarConflict)
    Private m_IsInPreviewMode As Boolean
    Private m_SelectedDates As List(Of Date)


#Region " Cancel Command "


    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' Each read of the property builds a new RelayCommand, and no can-execute predicate is
            ' given.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(e As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)() _
           .Publish(Nothing)
    End Sub
    Public ReadOnly Property ApplyTemplateHistoryCommand As ICommand
        Get
            ' Whether the command can run is decided by a SecurityManager.HasAccess check on the
            ' apply-history secured action.
            Return New RelayCommand(AddressOf OnApplyTemplateHistoryCommand, Function() SecurityManager.HasAccess(SecuredActions.CM_TEMPLTAPPLYHIST, True))
        End Get
    End Property

    Private Sub OnApplyTemplateHistoryCommand(e As Object)
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent)() _
       .Publish("ApplyTemplateHistory")
    End Sub
#End Region

    Protected Overrides Sub OnMonthChanged(Param As Object)
        Dim selectedDate As Nullable(Of DateTime)

        selectedDate = Nothing

        ' Only a DateTime parameter is used; anything else, including Nothing, falls back to
        ' CurrentYear and CurrentMonth.
        If Not Param Is Nothing AndAlso TypeOf Param Is DateTime Then
            Dim dateFromParamDate As DateTime = CType(Param, DateTime)
            selectedDate = New Date(dateFromParamDate.Year, dateFromParamDate.Month, 1)
        Else
            selectedDate = New Date(CType(CurrentYear, Integer), CType(CurrentMonth, Integer), 1)
            ' The fallback is 00:01 on the first of the month, while the parameter branch stays at
            ' midnight.
            selectedDate = selectedDate.Value.AddMinutes(1)
        End If

        UpdateSelectedDate(selectedDate)
    End Sub

    Private Sub CheckForConflicts()

        ' StartDate and EndDate must both have values, or .Value throws. The template type ID is
        ' cast to the TemplateType enum, and each call replaces the previous m_Conflicts.
        m_Conflicts = MasterCalendarDay.CheckIfWeCanApplyTemplateOnSelectedDates(m_CurrentClinicID, CType(Me.SelectedTemplateType.ID, TemplateType),
                                                         Me.SelectedTemplateOption,
                                                         Me.SelectedTemplate.ID,
                                                         StartDate.Value, EndDate.Value, m_SelectedDates, m_IsInPreviewMode)
    End Sub

End Class
