' Four nested list view-models sit inside ManageCommunicationQueue: family, operations, finance
' and food. Each holds a bindable list of ParticipantCommunication items and a selected item.
' Setting the selection first assigns the field, then raises PropertyChanged, then raises a
' class-specific changed event, so every listener reads the new value. The remove command does not
' touch the list itself; it only forwards its command parameter through a remove event, leaving
' the actual removal to whoever handles that event.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Windows.Input
Imports Tormevo.Framework.ActionModels
Imports Tormevo.Framework.ApplicationErrors
Imports Tormevo.Framework.BusinessLogicSecurity
Imports Tormevo.Framework.ScreenModels
Imports Tormevo.Framework.ScreeningProcess
Imports Tormevo.Model

Partial Public Class ManageCommunicationQueue
    Inherits ViewModelBase

#Region "Family Communication List View-level Children Class"

    Partial Public Class FamilyCommunicationList
        Inherits ViewModelBase

#Region "Properties"

        ''' <summary>
        ''' Replacing the whole collection raises PropertyChanged so bindings switch to the new
        ''' instance; item-level changes are reported by the ObservableCollection itself.
        ''' </summary>
        Public Property FamilyCommunicationsControlList As ObservableCollection(Of ParticipantCommunication)
            Get
                Return m_FamilyCommunicationsControlList
            End Get
            Set(value As ObservableCollection(Of ParticipantCommunication))
                m_FamilyCommunicationsControlList = value
                RaisePropertyChanged("FamilyCommunicationsControlList")
            End Set
        End Property


        ''' <summary>
        ''' The current selection in the family list; the setter is the only place that announces
        ''' selection changes to listeners.
        ''' </summary>
        Public Property SelectedFilteredFamilyCommunications As ParticipantCommunication
            Get
                Return m_SelectedFilteredFamilyCommunications
            End Get
            Set(value As ParticipantCommunication)
                m_SelectedFilteredFamilyCommunications = value
                RaisePropertyChanged("SelectedFilteredFamilyCommunications")

                ' Raised after PropertyChanged and after the field is stored, so a handler that
                ' reads SelectedFilteredFamilyCommunications sees the new value.
                RaiseEvent FamilySelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property

#End Region

#Region "Remove Message"

        ''' <summary>
        ''' Every read of this property builds a new RelayCommand, so a binding that reads it twice
        ''' gets two distinct command objects.
        ''' </summary>
        Public ReadOnly Property RemoveMessage As ICommand
            Get
                ' The second argument decides whether the command may run: only users with update
                ' access to the communications queue page can remove a message.
                Return New RelayCommand(AddressOf OnRemoveCommunication, _
                                        Function() (SecurityManager.HasUpdateAccess(SecurityResourceTypes.Page_CommunicationsQueue)))

            End Get
        End Property

        ''' <summary>
        ''' Passes the command parameter through unchanged, usually the bound item or Nothing, so
        ''' the handler must cope with either.
        ''' </summary>
        Private Sub OnRemoveCommunication(ByVal param As Object)

            RaiseEvent RemoveFamilyCommunication(param)
        End Sub
#End Region

        ''' <summary>
        ''' Delegate types declared explicitly for the family events, while the finance and food
        ''' classes declare their event signatures inline.
        ''' </summary>
        Public Delegate Sub FamilySelectedFilteredMassParticipantCommunicationsChangedEventHandler()
        Public Delegate Sub RemoveFamilyCommunicationEventHandler(ByVal param As Object)

    End Class
#End Region

#Region "Operations Communication List View-level Children Class"

    Partial Public Class OperationsCommunicationList
        Inherits ViewModelBase

#Region "Properties"

        ''' <summary>
        ''' The operations list starts as an empty collection rather than Nothing, so a binding made
        ''' before any assignment shows zero rows.
        ''' </summary>
        Private m_OperationsCommunicationsControlList As ObservableCollection(Of ParticipantCommunication) = New ObservableCollection(Of ManageCommunicationQueue.ParticipantCommunication)

        ''' <summary>
        ''' Unlike the finance and food selections, which start as Nothing, the operations selection
        ''' starts as a blank ParticipantCommunication.
        ''' </summary>
        Private m_SelectedFilteredOperationsCommunications As ParticipantCommunication = New ParticipantCommunication

#End Region

        ''' <summary>
        ''' Operations counterparts of the family events, declared with named delegate types.
        ''' </summary>
        Public Event OperationsSelectedFilteredMassParticipantCommunicationsChanged As OperationsSelectedFilteredMassParticipantCommunicationsChangedEventHandler
        Public Event RemoveOperationsCommunication As RemoveOperationsCommunicationEventHandler

    End Class

#End Region

#Region "Finance Communication List View-level Children Class"

    Public Class FinanceCommunicationList
        Inherits ViewModelBase

#Region "Properties"

        Private m_FinanceCommunicationsControlList As ObservableCollection(Of ParticipantCommunication) = New ObservableCollection(Of ParticipantCommunication)
        ''' <summary>
        ''' Same replace-and-notify pattern as the family list, applied to the finance messages.
        ''' </summary>
        Public Property FinanceCommunicationsControlList As ObservableCollection(Of ParticipantCommunication)
            Get
                Return m_FinanceCommunicationsControlList
            End Get
            Set(value As ObservableCollection(Of ParticipantCommunication))
                m_FinanceCommunicationsControlList = value
                RaisePropertyChanged("FinanceCommunicationsControlList")
            End Set
        End Property

        ''' <summary>
        ''' No initializer, so the finance selection is Nothing until the setter runs.
        ''' </summary>
        Private m_SelectedFilteredFinanceCommunications As ParticipantCommunication
        Public Property SelectedFilteredFinanceCommunications As ParticipantCommunication
            Get
                Return m_SelectedFilteredFinanceCommunications
            End Get
            Set(value As ParticipantCommunication)
                m_SelectedFilteredFinanceCommunications = value
                RaisePropertyChanged("SelectedFilteredFinanceCommunications")

                ' Fires on every assignment, even when the same item or Nothing is set again,
                ' because the setter makes no equality check.
                RaiseEvent FinanceSelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property
#End Region

#Region "Remove Message"
        ''' <summary>
        ''' Uses the same page permission as the other lists, so all four remove buttons are enabled
        ''' or disabled together.
        ''' </summary>
        Public ReadOnly Property RemoveMessage As ICommand
            Get
                Return New RelayCommand(AddressOf OnRemoveCommunication, _
      Function() (SecurityManager.HasUpdateAccess(SecurityResourceTypes.Page_CommunicationsQueue)))

            End Get
        End Property

        ''' <summary>
        ''' Forwards the parameter to the RemoveFinanceCommunication handlers and does nothing
        ''' itself when no handler is attached.
        ''' </summary>
        Private Sub OnRemoveCommunication(ByVal param As Object)

            RaiseEvent RemoveFinanceCommunication(param)
        End Sub
#End Region


        ''' <summary>
        ''' Both events are parameterless or take a plain Object, so handlers receive no typed item
        ''' and must cast the parameter.
        ''' </summary>
        Public Event FinanceSelectedFilteredMassParticipantCommunicationsChanged()
        Public Event RemoveFinanceCommunication(ByVal param As Object)

    End Class
#End Region

#Region "Food Communication List View-level Children Class"

    Public Class FoodCommunicationList
        Inherits ViewModelBase

#Region "Properties"

        ''' <summary>
        ''' Starts empty rather than Nothing, matching the finance list.
        ''' </summary>
        Private m_FoodCommunicationsControlList As ObservableCollection(Of ParticipantCommunication) = New ObservableCollection(Of ParticipantCommunication)
        Public Property FoodCommunicationsControlList As ObservableCollection(Of ParticipantCommunication)
            Get
                Return m_FoodCommunicationsControlList
            End Get
            Set(value As ObservableCollection(Of ParticipantCommunication))
                m_FoodCommunicationsControlList = value
                RaisePropertyChanged("FoodCommunicationsControlList")
            End Set
        End Property


        ''' <summary>
        ''' No initializer, so the food selection is Nothing until the first assignment.
        ''' </summary>
        Private m_SelectedFilteredFoodCommunications As ParticipantCommunication
        Public Property SelectedFilteredFoodCommunications As ParticipantCommunication
            Get
                Return m_SelectedFilteredFoodCommunications
            End Get
            Set(value As ParticipantCommunication)
                m_SelectedFilteredFoodCommunications = value
                RaisePropertyChanged("SelectedFilteredFoodCommunications")

                ' Raised after the bound property changes, the same order used in the family and
                ' finance lists.
                RaiseEvent FoodSelectedFilteredMassParticipantCommunicationsChanged()
            End Set
        End Property

#End Region

#Region "Remove Message"

        ''' <summary>
        ''' A new command on each read, gated by the same update-access check on the communications
        ''' queue page.
        ''' </summary>
        Public ReadOnly Property RemoveMessage As ICommand
            Get
                Return New RelayCommand(AddressOf OnRemoveCommunication, _
                                        Function() (SecurityManager.HasUpdateAccess(SecurityResourceTypes.Page_CommunicationsQueue)))

            End Get
        End Property

        Private Sub OnRemoveCommunication(ByVal param As Object)

            ' Removal is delegated entirely to the RemoveFoodCommunication handlers; this class
            ' never edits its own list.
            RaiseEvent RemoveFoodCommunication(param)
        End Sub
#End Region


        ''' <summary>
        ''' Declared inline like the finance events; they carry no sender argument, so a handler
        ''' attached to several lists cannot tell which list raised them.
        ''' </summary>
        Public Event FoodSelectedFilteredMassParticipantCommunicationsChanged()
        Public Event RemoveFoodCommunication(ByVal param As Object)

    End Class
#End Region

End Class
