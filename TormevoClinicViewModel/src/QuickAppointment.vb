' Wraps one Appointment for a quick-scheduling view, exposing its date, time range, type,
' individual, WIC category and status, and staff as display text, which yields Nothing or an empty
' string when there is no appointment. Choosing an individual through SelectedIndividual writes it
' onto the appointment, clears the cached category, recomputes the family WIC ID and the
' selection-required flag, and announces every dependent property. A comment-thread view model is
' built lazily for the current appointment, and any comment added, edited or deleted in it marks
' this view model dirty. The add-asset command only raises AddAssetToAppointment and leaves the
' work to subscribers.
Imports Tormevo.Framework.ViewModels.ViewModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports System.Collections.Generic
Imports Tormevo.Clinic.Core
Imports Tormevo.Framework

Public Class QuickAppointment
    Inherits ViewModelBase

    Private m_Appointment As Appointment
    ''' <summary>
    ''' Cached WIC category name for the current individual; Nothing means not yet read, so
    ''' WICCategoryName fetches it again on the next read.
    ''' </summary>
    Private m_Category As String
    ''' <summary>
    ''' Comment-thread view model for the current appointment, created on the first read of
    ''' ThreadedCommentsVM and dropped whenever the appointment is replaced.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_SelectedIndividual As Individual
    Private m_SelectedAssets As List(Of DisplayStringValue)
    Private m_FamilyWICID As String
    Private m_IsIndividualSelectionRequired As Boolean

    Public Event AddAssetToAppointment(ByVal Appointment As Appointment)

    Public Sub New(ByVal AppointmentModelObj As Appointment)
        m_Appointment = AppointmentModelObj

        ' Set here and again by SelectedIndividual. The Appointment setter does not recalculate it.
        m_IsIndividualSelectionRequired = m_Appointment IsNot Nothing AndAlso m_Appointment.IndividualID = 0

        ' The family WIC ID is read only when an individual is linked; with IndividualID 0 it
        ' stays Nothing until SelectedIndividual sets it.
        If (m_Appointment IsNot Nothing AndAlso m_Appointment.IndividualID > 0) Then m_FamilyWICID = m_Appointment.Individual.Family.WicId
    End Sub

    Public Property Appointment() As Appointment
        Get
            Return m_Appointment
        End Get
        Set(ByVal value As Appointment)
            m_Appointment = value
            ' The category and comment thread belong to the previous appointment, so both are read again.
            m_Category = Nothing
            m_ThreadedCommentsVM = Nothing

            If (m_Appointment IsNot Nothing AndAlso m_Appointment.IndividualID > 0) Then m_FamilyWICID = m_Appointment.Individual.Family.WicId

            Me.RaisePropertyChanged()
        End Set
    End Property

    Public Property FamilyWICID As String
        Get
            Return m_FamilyWICID
        End Get
        Set(ByVal value As String)
            m_FamilyWICID = value
            Me.RaisePropertyChanged("FamilyWICID")
        End Set
    End Property

    Public ReadOnly Property ScheduledDateString() As String
        Get
            ' An empty string rather than Nothing keeps the bound date text blank when there is no
            ' appointment.
            Return If(m_Appointment Is Nothing, String.Empty, m_Appointment.ScheduledDate.ToShortDateString)
        End Get
    End Property

    Public ReadOnly Property AppointmentTimeString() As String
        Get
            ' Joins the two times with the word to; if the start and end StringValue are 9:00 and
            ' 9:30, the result is "9:00 to 9:30".
            Return If(m_Appointment Is Nothing, String.Empty, m_Appointment.ScheduledStartTime.StringValue & " to " & m_Appointment.ScheduledEndTime.StringValue)
        End Get
    End Property

    Public ReadOnly Property AppointmentTypeName() As String
        Get
            Return If(m_Appointment Is Nothing, Nothing, m_Appointment.AppointmentType.Name)
        End Get
    End Property

    Public ReadOnly Property IsIndividualSelectionRequired() As Boolean
        Get
            Return m_IsIndividualSelectionRequired
        End Get
    End Property

    Public Property SelectedIndividual() As Individual
        Get
            Return m_SelectedIndividual
        End Get
        Set(ByVal value As Individual)
            m_SelectedIndividual = value
            ' The choice is written straight onto the underlying appointment, so the getters that
            ' read m_Appointment.Individual see the new individual.
            m_Appointment.Individual = m_SelectedIndividual
            ' Clearing the cache forces WICCategoryName to ask the newly chosen individual.
            m_Category = Nothing
            ' The null-conditional operator yields Nothing when the selection is cleared, and a
            ' cleared selection makes selection required again on the next line.
            m_FamilyWICID = m_SelectedIndividual?.Family.WicId
            m_IsIndividualSelectionRequired = m_SelectedIndividual Is Nothing

            ' Every property derived from the individual is announced together so bound views
            ' refresh as one.
            Me.RaisePropertyChanged("SelectedIndividual", "IndividualName", "WICCategoryName", "WICStatusString", "FamilyWICID", "IsIndividualSelectionRequired")
        End Set
    End Property

    Public ReadOnly Property IndividualName() As String
        Get
            ' Returns Nothing, not an empty string, when no individual is linked, that is, when
            ' IndividualID is 0.
            Return If(m_Appointment Is Nothing OrElse m_Appointment.IndividualID = 0, Nothing, m_Appointment.Individual.FullName)
        End Get
    End Property

    Public ReadOnly Property WICCategoryName() As String
        Get
            If m_Appointment Is Nothing OrElse m_Appointment.IndividualID = 0 Then Return Nothing

            ' Computed once per individual; the Appointment and SelectedIndividual setters reset
            ' the cache.
            If m_Category Is Nothing Then m_Category = m_Appointment.Individual.GetWICCategoryName()
            Return m_Category
        End Get
    End Property

    Public ReadOnly Property WICStatusString As String
        Get
            Return If(m_Appointment Is Nothing OrElse m_Appointment.IndividualID = 0, Nothing, Individual.GetWICStatusName(m_Appointment.Individual.WicStatus.ToString()))
        End Get
    End Property

    Public ReadOnly Property WICStaffName() As String
        Get
            ' A specific WIC staff member takes precedence over a generic staff role, so an
            ' appointment with both IDs set shows the staff member's name; with neither set, the
            ' result is Nothing.
            Return If(m_Appointment Is Nothing OrElse (Not m_Appointment.WICStaffID.HasValue AndAlso Not m_Appointment.GenericStaffRoleID.HasValue), Nothing, _
                                                        If(m_Appointment.WICStaffID.HasValue, m_Appointment.WICStaff.Name, m_Appointment.GenericStaffRole.Name))
        End Get
    End Property

    Public Property SelectedAssets As List(Of DisplayStringValue)
        Get
            Return m_SelectedAssets
        End Get
        Set(ByVal value As List(Of DisplayStringValue))
            m_SelectedAssets = value

            Me.RaisePropertyChanged("SelectedAssets")
        End Set
    End Property

    Public ReadOnly Property AddAssetToAppointmentCommand As ICommand
        Get
            ' A new RelayCommand is built on every read, and each one routes to
            ' OnAddAssetToAppointment.
            Return New RelayCommand(AddressOf OnAddAssetToAppointment)
        End Get
    End Property

    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Built on first read for each appointment and requires m_Appointment. The handlers below
            ' are therefore attached once per thread.
            If m_ThreadedCommentsVM Is Nothing Then
                If m_Appointment.CommentThreadID.HasValue Then
                    ' An existing thread is loaded by its ID, and its PageIsDirty is reset to
                    ' False so that the freshly built thread starts out unchanged.
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_Appointment.CommentThreadID.Value})
                    m_ThreadedCommentsVM.PageIsDirty = False
                Else
                    ' Without a thread ID, an empty comment view model is created instead.
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property

    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        ' Sets this view model's own PageIsDirty, not the thread's, so any comment change marks
        ' this view model as changed.
        If m_ThreadedCommentsVM IsNot Nothing Then PageIsDirty = True
    End Sub

    Private Sub OnAddAssetToAppointment(ByVal Param As Object)
        ' The command parameter is ignored; subscribers receive the current appointment and carry
        ' out the asset work themselves.
        RaiseEvent AddAssetToAppointment(m_Appointment)
    End Sub
End Class
