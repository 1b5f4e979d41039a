' Wraps one role-to-staff-training-type link record from the model layer so a view can bind to it,
' edit it, and save or delete it through commands. Property setters write straight through to the
' wrapped model and then raise a change notification. The instance commands and the public Save
' and Delete methods all pass the work to the same model object. Shared functions load lists of
' model records and wrap each one in a new view model.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Collections.Generic
Imports System.Windows.Input

Public Class AppRoletoStaffTrainingTypeVM
    Inherits ViewModelBase
    ''' <summary>
    ''' This is the single wrapped model record. Every property, Save and Delete reads or acts on
    ''' it, so this class keeps no separate copy of the values.
    ''' </summary>
    Private m_AppRoletoStaffTrainingType As Model.AppRoletoStaffTrainingType

    Public Property StaffTrainingTypeID() As Integer
        Get
            Return m_AppRoletoStaffTrainingType.StaffTrainingTypeID
        End Get
        Set(ByVal value As Integer)
            ' The model is updated before the notification is raised, so a handler that reads
            ' StaffTrainingTypeID sees the new value. The string passed must match the property
            ' name exactly.
            m_AppRoletoStaffTrainingType.StaffTrainingTypeID = value
            RaisePropertyChanged("StaffTrainingTypeID")
        End Set
    End Property

    Public Property AppRoleID() As Integer
        Get
            Return m_AppRoletoStaffTrainingType.AppRoleID
        End Get
        Set(ByVal value As Integer)
            m_AppRoletoStaffTrainingType.AppRoleID = value
            RaisePropertyChanged("AppRoleID")
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so a bound view can show the model's ID but cannot change it through
    ''' this class.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return m_AppRoletoStaffTrainingType.ID
        End Get
    End Property

    ''' <summary>
    ''' Creates an empty model so the properties never read from an unset field.
    ''' </summary>
    Public Sub New()
        m_AppRoletoStaffTrainingType = New Model.AppRoletoStaffTrainingType
    End Sub

    Public Sub New(ByRef passedAppRoletoStaffTrainingType As Model.AppRoletoStaffTrainingType)
        m_AppRoletoStaffTrainingType = New Model.AppRoletoStaffTrainingType
        ' After this line the field holds the passed model rather than the one just created, so
        ' Save and Delete act on the caller's record.
        m_AppRoletoStaffTrainingType = passedAppRoletoStaffTrainingType

    End Sub

    ''' <summary>
    ''' Builds a new link from the two keys. For example, New(3, 7) gives AppRoleID 3 and
    ''' StaffTrainingTypeID 7. The constructor does not persist the record; Save must be called for
    ''' that.
    ''' </summary>
    Public Sub New(ByVal passedAppRoleID As Integer, ByVal passedStaffEventTypeID As Integer)
        m_AppRoletoStaffTrainingType = New Model.AppRoletoStaffTrainingType
        m_AppRoletoStaffTrainingType = New Model.AppRoletoStaffTrainingType
        m_AppRoletoStaffTrainingType.AppRoleID = passedAppRoleID
        m_AppRoletoStaffTrainingType.StaffTrainingTypeID = passedStaffEventTypeID

    End Sub

    ''' <summary>
    ''' Each read returns a new RelayCommand bound to OnSave. The command parameter is ignored.
    ''' </summary>
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Private Sub OnSave(ByVal commandParameter As Object)
        Me.Save()
    End Sub

    Public Sub Save()
        ' Persistence is left entirely to the model. No property-change notification is raised
        ' here.
        m_AppRoletoStaffTrainingType.Save()
    End Sub
    Public ReadOnly Property DeleteCommand() As ICommand
        Get
            ' This follows the same pattern as SaveCommand: a new command on each read, routed to
            ' Delete.
            Return New RelayCommand(AddressOf OnDelete)
        End Get
    End Property

    Private Sub OnDelete(ByVal commandParameter As Object)
        Me.Delete()
    End Sub

    Public Sub Delete()
        m_AppRoletoStaffTrainingType.Delete()
    End Sub

    ''' <summary>
    ''' Wraps each model record in its own view model, in the order the model returns them. An empty
    ''' model list gives an empty collection.
    ''' </summary>
    Public Shared Function GetAllAppRoletoStaffTrainingTypes() As ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM)
        Dim passedAppRoletoStaffTrainingType As IList(Of Model.AppRoletoStaffTrainingType)
        passedAppRoletoStaffTrainingType = Model.AppRoletoStaffTrainingType.GetAllAppRoletoStaffTrainingTypes
        Dim returnAppRoletoStaffTrainingTypeVMList As ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM) = _
            New ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM)
        For Each childAppRoletoStaffTrainingType As Model.AppRoletoStaffTrainingType In passedAppRoletoStaffTrainingType
            returnAppRoletoStaffTrainingTypeVMList.Add(New AppRoletoStaffTrainingTypeVM(childAppRoletoStaffTrainingType))
        Next
        Return returnAppRoletoStaffTrainingTypeVMList
    End Function

    ''' <summary>
    ''' This works like GetAllAppRoletoStaffTrainingTypes, but only the model's records for the
    ''' given role ID are wrapped.
    ''' </summary>
    Public Shared Function GetAllAppRoletoStaffTrainingTypesByAppRoleID(ByVal passedAppRoleId As Integer) As ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM)
        Dim passedAppRoletoStaffTrainingType As IList(Of Model.AppRoletoStaffTrainingType)
        passedAppRoletoStaffTrainingType = Model.AppRoletoStaffTrainingType.GetAllAppRoletoStaffTrainingTypesByAppRoleID(passedAppRoleId)
        Dim returnAppRoletoStaffTrainingTypeVMList As ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM) = _
            New ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM)
        For Each childAppRoletoStaffTrainingType As Model.AppRoletoStaffTrainingType In passedAppRoletoStaffTrainingType
            returnAppRoletoStaffTrainingTypeVMList.Add(New AppRoletoStaffTrainingTypeVM(childAppRoletoStaffTrainingType))
        Next
        Return returnAppRoletoStaffTrainingTypeVMList
    End Function

    ''' <summary>
    ''' This works like GetAllAppRoletoStaffTrainingTypes, but only the model's records for the
    ''' given training type ID are wrapped.
    ''' </summary>
    Public Shared Function GetAllAppRoletoStaffTrainingTypesByStaffTrainingTypeID(ByVal passedStaffTrainingTypeID As Integer) As ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM)
        Dim passedAppRoletoStaffTrainingType As IList(Of Model.AppRoletoStaffTrainingType)
        passedAppRoletoStaffTrainingType = Model.AppRoletoStaffTrainingType.GetAllAppRoletoStaffTrainingTypesByStaffTrainingTypeID(passedStaffTrainingTypeID)
        Dim returnAppRoletoStaffTrainingTypeVMList As ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM) = _
            New ThreadSafeObservableCollection(Of AppRoletoStaffTrainingTypeVM)
        For Each childAppRoletoStaffTrainingType As Model.AppRoletoStaffTrainingType In passedAppRoletoStaffTrainingType
            returnAppRoletoStaffTrainingTypeVMList.Add(New AppRoletoStaffTrainingTypeVM(childAppRoletoStaffTrainingType))
        Next
        Return returnAppRoletoStaffTrainingTypeVMList
    End Function


End Class
