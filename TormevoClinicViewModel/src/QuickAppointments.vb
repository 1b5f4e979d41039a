Imports System.Collections.Generic
Imports System.Linq
Imports Tormevo.Framework.ViewModels.ViewModel
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.Core

''' <summary>
''' Groups candidate appointments for one screen row. Date and family ID come from the first item
''' only, so the list must be non-empty before either is read.
''' </summary>
Public Class QuickAppointments
    Inherits ViewModelBase

    Private m_IsSelected As Boolean
    Private m_PossibleAppointments As IList(Of QuickAppointment) = New List(Of QuickAppointment)

    ''' <summary>
    ''' Keeps the caller's list reference rather than a copy; a null list makes IsSelected throw
    ''' when set to True.
    ''' </summary>
    Public Sub New(ByVal QuickAppointments As IList(Of QuickAppointment))
        m_PossibleAppointments = QuickAppointments
    End Sub

    ''' <summary>
    ''' Gets or sets the is selected.
    ''' </summary>
    ''' <value>The is selected.</value>
    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            ' Only a change from False to True publishes. An empty list forces the value back to
            ' False, and the notification below still fires so a bound control returns to
            ' unchecked.
            If Not m_IsSelected AndAlso value Then
                If m_PossibleAppointments.Count = 0 Then
                    value = False
                Else
                    'Notify subscribers that the IsSelected changed to True.
                    EventAggregatorservice.EventService.GetEvent(Of SelectionChanged).Publish(ScheduledDate)
                End If
            End If
            m_IsSelected = value
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Gets first quick appointment's family WIC ID 
    ''' </summary>
    ''' <value>The family's WIC ID</value>
    Public ReadOnly Property FamilyWICID() As String
        Get
            ' First() throws InvalidOperationException on an empty list.
            Return m_PossibleAppointments.First().FamilyWICID
        End Get
    End Property

    ''' <summary>
    ''' Gets first quick appointment's scheduled date so that the correct date will kept in bindings when the entire list is methodically checked
    ''' </summary>
    ''' <value>The scheduled date as a string</value>
    Public ReadOnly Property ScheduledDate() As String
        Get
            Return m_PossibleAppointments.First().ScheduledDateString
        End Get
    End Property

    ''' <summary>
    ''' Replacing the list raises no change notification and leaves IsSelected as it is.
    ''' </summary>
    Public Property PossibleAppointmentsList() As IList(Of QuickAppointment)
        Get
            Return m_PossibleAppointments
        End Get
        Set(value As IList(Of QuickAppointment))
            m_PossibleAppointments = value
        End Set
    End Property

    ''' <summary>
    ''' This is used to send out the Scheduled date of the selected QuickAppointment to the QuickAppointmentQueueVM
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SelectionChanged
        Inherits CompositePresentationEvent(Of String)
    End Class

End Class
