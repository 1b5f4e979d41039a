' Holds the row model for communication queue entries and two list view models that show those
' rows. A row carries participant, template and delivery-channel data. Setting its Email, Print or
' Phone flag publishes a shared aggregator event so any subscriber can react to a channel change.
' The operations and vendor lists each hold a collection of rows and a selected row. Each list
' exposes a remove command that does no removal itself: when update access allows it, it raises an
' event with the command parameter, and a subscriber performs the removal.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events

Partial Public Class ManageCommunicationQueue
    Inherits ViewModelBase

    ''' <summary>
    ''' Takes no arguments, so handlers must read the current selection from the sender's properties
    ''' themselves.
    ''' </summary>
    Public Delegate Sub SelectedFilteredMassParticipantCommunicationsChangedEventHandler()

#Region "Model Classes"
    ''' <summary>
    ''' Of all its setters, only Email, Print and Phone send any notification, and they use the
    ''' event aggregator rather than PropertyChanged, so the other properties do not refresh bound
    ''' views when changed in code.
    ''' </summary>
    Public Class ParticipantCommunication
        Inherits CommunicationQueue
        ''' <summary>
        ''' Raised from the Print setter after the shared event has been published, carrying the
        ''' newly stored value.
        ''' </summary>
        Public Delegate Sub IsPrintClickedEventHandler(clicked As Boolean)
        Public Event IsPrintClicked As IsPrintClickedEventHandler
        Public Delegate Sub IsEmailClickedEventHandler(clicked As Boolean)
        Public Event IsEmailClicked As IsEmailClickedEventHandler
        ''' <summary>
        ''' Leaves Parent as Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Keeps a reference to the owning queue view model; the property setter stores whatever it
        ''' is given without checks.
        ''' </summary>
        Public Sub New(Parent As ManageCommunicationQueue)
            Me.Parent = Parent
        End Sub
        Private m_Parent As ManageCommunicationQueue

        Public Property Parent As ManageCommunicationQueue
            Get
                Return m_Parent
            End Get
            Set(value As ManageCommunicationQueue)
                m_Parent = value
            End Set
        End Property

        Private m_ParentGuardianName As String
        Public Property ParentGuardianName As String
            Get
                Return Me.m_ParentGuardianName
            End Get
            Set(value As String)
                Me.m_ParentGuardianName = value
            End Set
        End Property

        Private m_LastName As String
        Public Property LastName As String
            Get
                Return Me.m_LastName
            End Get
            Set(value As String)
                Me.m_LastName = value
            End Set
        End Property

        Private m_CommunicationType As String
        Public Property CommunicationType As String
            Get
                Return Me.m_CommunicationType
            End Get
            Set(value As String)
                Me.m_CommunicationType = value
            End Set
        End Property

        Private m_TemplateType As String
        Public Property TemplateType As String
            Get
                Return Me.m_TemplateType
            End Get
            Set(value As String)
                Me.m_TemplateType = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as an integer; nothing in this class interprets its value.
        ''' </summary>
        Private m_PreferredID As Integer
        Public Property PreferredID As Integer
            Get
                Return Me.m_PreferredID
            End Get
            Set(value As Integer)
                Me.m_PreferredID = value
            End Set
        End Property

        Private m_Email As Boolean
        ''' <summary>
        ''' Every assignment publishes, even one that does not change the value. The payload is
        ''' always True, so it only signals that a change happened. The field is written first, so
        ''' aggregator subscribers and IsEmailClicked handlers both read the new value.
        ''' </summary>
        Public Property [Email] As Boolean
            Get
                Return Me.m_Email
            End Get
            Set(value As Boolean)
                Me.m_Email = value
                EventAggregatorservice.EventService.GetEvent(Of ParticipantCommunicationChanged).Publish(True)
                RaiseEvent IsEmailClicked(value)
            End Set
        End Property

        Private m_Print As Boolean
        ''' <summary>
        ''' Same order as Email: store, publish the shared event, then raise IsPrintClicked with the
        ''' new value.
        ''' </summary>
        Public Property Print As Boolean
            Get
                Return Me.m_Print
            End Get
            Set(value As Boolean)
                Me.m_Print = value
                EventAggregatorservice.EventService.GetEvent(Of ParticipantCommunicationChanged).Publish(True)
                RaiseEvent IsPrintClicked(value)
            End Set
        End Property

        Private m_Phone As Boolean
        ''' <summary>
        ''' Publishes the shared event like the other channels but has no per-row event of its own.
        ''' </summary>
        Public Property Phone As Boolean
            Get
                Return Me.m_Phone
            End Get
            Set(value As Boolean)
                Me.m_Phone = value
                EventAggregatorservice.EventService.GetEvent(Of ParticipantCommunicationChanged).Publish(True)
            End Set
        End Property

        ''' <summary>
        ''' The Enabled flags are plain storage. Setting them does not clear or block Email, Print
        ''' or Phone and publishes nothing, so callers must keep the two sets consistent.
        ''' </summary>
        Private m_EmailEnabled As Boolean
        Public Property EmailEnabled As Boolean
            Get
                Return Me.m_EmailEnabled
            End Get
            Set(value As Boolean)
                Me.m_EmailEnabled = value
            End Set
        End Property

        Private m_PrintEnabled As Boolean
        Public Property PrintEnabled As Boolean
            Get
                Return Me.m_PrintEnabled
            End Get
            Set(value As Boolean)
                Me.m_PrintEnabled = value
            End Set
        End Property

        Private m_PhoneEnabled As Boolean
        Public Property PhoneEnabled As Boolean
            Get
                Return Me.m_PhoneEnabled
            End Get
            Set(value As Boolean)
                Me.m_PhoneEnabled = value
            End Set
        End Property

        Private m_Preference As String
        Public Property Preference As String
            Get
                Return Me.m_Preference
            End Get
            Set(value As String)
                Me.m_Preference = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty collection, so reading it returns a usable list unless the setter has
        ''' assigned Nothing.
        ''' </summary>
        Private m_Attachments As New ObservableCollection(Of AttachmentsList)
        Public Property Attachments As ObservableCollection(Of AttachmentsList)
            Get
                Return Me.m_Attachments
            End Get
            Set(value As ObservableCollection(Of AttachmentsList))
                Me.m_Attachments = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing means no appointment date is recorded.
        ''' </summary>
        Private m_AppointmentDate As Nullable(Of Date)
        Public Property AppointmentDate As Nullable(Of Date)
            Get
                Return Me.m_AppointmentDate
            End Get
            Set(value As Nullable(Of Date))
                Me.m_AppointmentDate = value
            End Set
        End Property

        Private m_WICID As String
        Public Property WICID As String
            Get
                Return m_WICID
            End Get
            Set(value As String)
                m_WICID = value
            End Set
        End Property

        Private m_ParticipantID As String
        Public Property ParticipantID As String
            Get
                Return m_ParticipantID
            End Get
            Set(value As String)
                m_ParticipantID = value
            End Set
        End Property
    End Class



    ''' <summary>
    ''' Aggregator event type with a Boolean payload. The composite library's GetEvent returns one
    ''' shared instance per event type, so every row publishes to the same subscribers.
    ''' </summary>
    Public Class ParticipantCommunicationChanged
        Inherits CompositePresentationEvent(Of Boolean)
    End Class
#End Region
    Partial Public Class OperationsCommunicationList
        Inherits ViewModelBase


#Region "Events"
        Public Delegate Sub OperationsSelectedFilteredMassParticipantCommunicationsChangedEventHandler()
#End Region

#Region "Fields"
#End Region

#Region "Properties"

        ''' <summary>
        ''' Replacing the whole collection also raises the selection-changed event so listeners can
        ''' recompute. Adding or removing items in the existing collection goes through no setter
        ''' and raises neither.
        ''' </summary>
        Public Property OperationsCommunicationsControlList As ObservableCollection(Of ParticipantCommunication)
            Get
                Return Me.m_OperationsCommunicationsControlList
            End Get
            Set(value As ObservableCollection(Of ParticipantCommunication))
                Me.m_OperationsCommunicationsControlList = value
                Me.RaisePropertyChanged("OperationsCommunicationsControlList")
                RaiseEvent OperationsSelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property

        ''' <summary>
        ''' Raises PropertyChanged for the binding, then the selection event for non-binding
        ''' listeners, in that order.
        ''' </summary>
        Public Property SelectedFilteredOperationsCommunications As ParticipantCommunication
            Get
                Return Me.m_SelectedFilteredOperationsCommunications
            End Get
            Set(value As ParticipantCommunication)
                Me.m_SelectedFilteredOperationsCommunications = value
                Me.RaisePropertyChanged("SelectedFilteredOperationsCommunications")
                RaiseEvent OperationsSelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property


#End Region

#Region "Commands"

        ''' <summary>
        ''' Each read builds a new RelayCommand. Its can-execute check queries SecurityManager every
        ''' time, so the bound control stays disabled for users without update access to the
        ''' communication queue.
        ''' </summary>
        Public ReadOnly Property RemoveMessage As ICommand
            Get
                Return New RelayCommand(New Action(Of Object)(AddressOf OnRemoveCommunication), Function() SecurityManager.HasUpdateAccess(SecurityMatrix.ManageCommunicationQueue))
            End Get
        End Property
        Public Delegate Sub RemoveOperationsCommunicationEventHandler(param As Object)

        ''' <summary>
        ''' Forwards the view's command parameter, typically the row to remove, through
        ''' RemoveOperationsCommunication; the collection is only changed by whoever handles that
        ''' event.
        ''' </summary>
        Private Sub OnRemoveCommunication(param As Object)

            RaiseEvent RemoveOperationsCommunication(param)

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Mirrors the operations list for vendor communications, but its collection setter raises only
    ''' PropertyChanged and not the selection event.
    ''' </summary>
    Public Class VendorCommunicationList
        Inherits ViewModelBase


#Region "Events"
        ''' <summary>
        ''' Declared with an inline parameterless signature instead of a separate delegate type.
        ''' </summary>
        Public Event VendorSelectedFilteredMassParticipantCommunicationsChanged()
#End Region

#Region "Fields"
        ''' <summary>
        ''' Starts empty so bindings have a collection before any data is loaded.
        ''' </summary>
        Private m_VendorCommunicationsControlList As New ObservableCollection(Of ParticipantCommunication)
        Private m_SelectedFilteredVendorCommunications As ParticipantCommunication
#End Region

#Region "Properties"

        ''' <summary>
        ''' Unlike the operations list, swapping the collection leaves the selection event unraised,
        ''' so selection listeners are not told about a reload.
        ''' </summary>
        Public Property VendorCommunicationsControlList As ObservableCollection(Of ParticipantCommunication)
            Get
                Return Me.m_VendorCommunicationsControlList
            End Get
            Set(value As ObservableCollection(Of ParticipantCommunication))
                Me.m_VendorCommunicationsControlList = value
                Me.RaisePropertyChanged("VendorCommunicationsControlList")
            End Set
        End Property

        ''' <summary>
        ''' Neither the collection nor this setter checks that the new value belongs to the current
        ''' collection.
        ''' </summary>
        Public Property SelectedFilteredVendorCommunications As ParticipantCommunication
            Get
                Return Me.m_SelectedFilteredVendorCommunications
            End Get
            Set(value As ParticipantCommunication)
                Me.m_SelectedFilteredVendorCommunications = value
                Me.RaisePropertyChanged("SelectedFilteredVendorCommunications")
                RaiseEvent VendorSelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property

#End Region

#Region "Commands"
        ''' <summary>
        ''' Uses the same access check as the operations list, so both remove buttons are enabled or
        ''' disabled together for a given user.
        ''' </summary>
        Public ReadOnly Property RemoveMessage As ICommand
            Get
                Return New RelayCommand(New Action(Of Object)(AddressOf OnRemoveCommunication), Function() SecurityManager.HasUpdateAccess(SecurityMatrix.ManageCommunicationQueue))
            End Get
        End Property
        Public Delegate Sub RemoveVendorCommunicationEventHandler(param As Object)
        Public Event RemoveVendorCommunication As RemoveVendorCommunicationEventHandler

        ''' <summary>
        ''' Does no removal itself; with no subscriber attached, executing the command has no
        ''' effect.
        ''' </summary>
        Private Sub OnRemoveCommunication(param As Object)

            RaiseEvent RemoveVendorCommunication(param)

        End Sub

#End Region

    End Class

End Class
