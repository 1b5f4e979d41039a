' Wraps one StaffTrainingHistory model object so a view can bind to it. Every bindable property
' reads straight from the model, and its setter writes to the model and then raises a change
' notification under that property's name. Saving is handed to the model, either by calling Save
' or by running SaveCommand. The shared Get functions fetch a list of model records from the Model
' layer and wrap each record in a new view model inside a ThreadSafeObservableCollection. The view
' model keeps no copy of the data, so the wrapped model object holds all of the state.
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo
Imports Tormevo.Framework

Public Class StaffTrainingHistoryVM
    Inherits ViewModelBase

#Region "Declarations" 'DOM:StaffTrainingHistoryVM.Declarations

  ''' <summary>
  ''' Starts as a fresh, empty model so that an instance built with the default constructor still
  ''' reads model defaults instead of throwing; the second constructor replaces this reference with
  ''' the record passed in.
  ''' </summary>
  Private m_StaffTrainingHistory As New Tormevo.Model.StaffTrainingHistory

#End Region


#Region "Property Wrappers"
  'DOM:StaffTrainingHistoryVM.PropertyWrappers

    Public Property IsActive As Boolean
        Get
            Return Me.m_StaffTrainingHistory.IsActive
        End Get
        Set(ByVal value As Boolean)
            ' The model is updated before the notification is raised, so a bound view that
            ' re-reads IsActive gets the new value. The string must match the property name
            ' exactly, or listeners bound to the property are never told it changed.
            Me.m_StaffTrainingHistory.IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public Property IsSystemAssigned As Boolean
        Get
            Return Me.m_StaffTrainingHistory.IsSystemAssigned
        End Get
        Set(ByVal value As Boolean)
            Me.m_StaffTrainingHistory.IsSystemAssigned = value
            RaisePropertyChanged("IsSystemAssigned")
        End Set
    End Property

    Public Property TrainingStatusID As Integer
        Get
            Return Me.m_StaffTrainingHistory.TrainingStatusID
        End Get
        Set(ByVal value As Integer)
            Me.m_StaffTrainingHistory.TrainingStatusID = value
            RaisePropertyChanged("TrainingStatusID")
        End Set
    End Property

    Public Property AppUserID As Integer
        Get
            Return Me.m_StaffTrainingHistory.AppUserID
        End Get
        Set(ByVal value As Integer)
            Me.m_StaffTrainingHistory.AppUserID = value
            RaisePropertyChanged("AppUserID")
        End Set
    End Property

    Public Property AppRoleID As Integer
        Get
            Return Me.m_StaffTrainingHistory.AppRoleID
        End Get
        Set(ByVal value As Integer)
            Me.m_StaffTrainingHistory.AppRoleID = value
            RaisePropertyChanged("AppRoleID")
        End Set
    End Property

    Public Property StaffTrainingTypeID As Integer
        Get
            Return Me.m_StaffTrainingHistory.StaffTrainingTypeID
        End Get
        Set(ByVal value As Integer)
            Me.m_StaffTrainingHistory.StaffTrainingTypeID = value
            RaisePropertyChanged("StaffTrainingTypeID")
        End Set
    End Property

    Public Property DueDate As Date
        Get
            Return Me.m_StaffTrainingHistory.DueDate
        End Get
        Set(ByVal value As Date)
            Me.m_StaffTrainingHistory.DueDate = value
            RaisePropertyChanged("DueDate")
        End Set
    End Property

    ''' <summary>
    ''' Nothing passes through unchanged in both directions, so a record without a completion date
    ''' stays without one.
    ''' </summary>
    Public Property CompletionDate As Nullable(Of Date)
        Get
            Return Me.m_StaffTrainingHistory.CompletionDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me.m_StaffTrainingHistory.CompletionDate = value
            RaisePropertyChanged("CompletionDate")
        End Set
    End Property

    ''' <summary>
    ''' This value is nullable, but GetAllStaffTrainingHistorysByStaffEventStaffID takes a plain
    ''' Integer, so records holding Nothing here cannot be selected through that lookup.
    ''' </summary>
    Public Property StaffEventStaffID As Nullable(Of Integer)
        Get
            Return Me.m_StaffTrainingHistory.StaffEventStaffID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            Me.m_StaffTrainingHistory.StaffEventStaffID = value
            RaisePropertyChanged("StaffEventStaffID")
        End Set
    End Property

    ''' <summary>
    ''' Has no setter and is read through the ModelBase view of the model, so only model code can
    ''' change it; this class never raises a change notification for ID.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return DirectCast(Me.m_StaffTrainingHistory, Tormevo.Model.ModelBase).ID
        End Get
    End Property
#End Region

#Region "Custom Properties"
  'DOM:StaffTrainingHistoryVM.CustomProperties


#End Region

#Region "Constructor"
  'DOM:StaffTrainingHistoryVM.Constructor

  Public Sub New()
        'default constructor
    End Sub

    ''' <summary>
    ''' Me.New first runs the parameterless constructor, and the field initializer there builds a
    ''' default model that the assignment below at once replaces. ByRef would let this constructor
    ''' reassign the caller's variable, but it only reads it.
    ''' </summary>
    Public Sub New(ByRef passedStaffTrainingHistory As Tormevo.Model.StaffTrainingHistory)

        'Initialize, then set the member variables of the VM to the data passed in our Model
        Me.New
        ' Only the reference is stored, so edits made through this view model change the caller's
        ' model object and the reverse. Passing Nothing makes every later property read or Save
        ' throw a NullReferenceException.
        m_StaffTrainingHistory = passedStaffTrainingHistory
    End Sub

#End Region

#Region "Methods"

  'DOM:StaffTrainingHistoryVM.Methods


#End Region

#Region "Commands" 'DOM:StaffTrainingHistoryVM.Commands

    ''' <summary>
    ''' Command to save a StaffTrainingHistory
    ''' </summary>
    ''' <returns>ICommand</returns>
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            ' Each read of this property builds a new RelayCommand around OnSave, so callers
            ' holding an earlier command still reach the same model.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' The command parameter is ignored, so running the command with any argument acts the same as
    ''' calling Save directly.
    ''' </summary>
    Private Sub OnSave(ByVal commandParameter As Object)
        Me.Save()
    End Sub


#End Region

#Region "Methods" 'DOM:StaffTrainingHistoryVM.Methods

    ''' <summary>
    '''   Saves a StaffTrainingHistory to the database.
    ''' </summary>
    Public Sub Save()
        ' No error handling here: any exception from the model's save reaches the caller of Save
        ' or whoever runs SaveCommand.
        m_StaffTrainingHistory.Save()
    End Sub

    ''' <summary>
    '''   Gets all StaffTrainingHistorys.
    ''' </summary>
    ''' <remarks>Generated by CodeSmith</remarks>
    Public Shared Function GetAllStaffTrainingHistory() As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        ' The full unfiltered list is fetched, and one view model is later built per entry in
        ' enumeration order. An empty list yields an empty collection, while a Nothing list would
        ' throw when the loop starts.
        Dim allStaffTrainingHistorysModel As IList(Of Tormevo.Model.StaffTrainingHistory) = Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorys()
        Dim allStaffTrainingHistorysVM As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM) = New ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        For Each StaffTrainingHistoryItem In allStaffTrainingHistorysModel
            ' Each new view model shares the model object from the list rather than a copy, so
            ' edits and Save act on that same record.
            allStaffTrainingHistorysVM.Add(New StaffTrainingHistoryVM(StaffTrainingHistoryItem))
        Next

        Return allStaffTrainingHistorysVM

    End Function


    ''' <summary>
    '''   Gets all StaffTrainingHistorys with a given TrainingStatusID.
    ''' </summary>
    ''' <remarks>Generated by CodeSmith</remarks>
    Public Shared Function GetAllStaffTrainingHistorysByTrainingStatusID(ByVal passedTrainingStatusID As Integer) _
    As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        ' Uses the same fetch-and-wrap pattern as the unfiltered version, with the status filter
        ' passed to the model query unchanged. When nothing matches, the result is an empty
        ' collection and never Nothing.
        Dim allStaffTrainingHistorysByTrainingStatusIDModel As IList(Of Tormevo.Model.StaffTrainingHistory) = Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorysByTrainingStatusID(passedTrainingStatusID)
        Dim allStaffTrainingHistorysByTrainingStatusIDVM As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM) = New ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        For Each StaffTrainingHistoryItem In allStaffTrainingHistorysByTrainingStatusIDModel
            allStaffTrainingHistorysByTrainingStatusIDVM.Add(New StaffTrainingHistoryVM(StaffTrainingHistoryItem))
        Next

        Return allStaffTrainingHistorysByTrainingStatusIDVM

    End Function


    ''' <summary>
    '''   Gets all StaffTrainingHistorys with a given AppUserID.
    ''' </summary>
    ''' <remarks>Generated by CodeSmith</remarks>
    Public Shared Function GetAllStaffTrainingHistorysByAppUserID(ByVal passedAppUserID As Integer) _
    As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        ' Filters by user through the model query; the returned collection holds one new view
        ' model per matching record, in the order the model list gives them.
        Dim allStaffTrainingHistorysByAppUserIDModel As IList(Of Tormevo.Model.StaffTrainingHistory) = Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorysByAppUserID(passedAppUserID)
        Dim allStaffTrainingHistorysByAppUserIDVM As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM) = New ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        For Each StaffTrainingHistoryItem In allStaffTrainingHistorysByAppUserIDModel
            allStaffTrainingHistorysByAppUserIDVM.Add(New StaffTrainingHistoryVM(StaffTrainingHistoryItem))
        Next

        Return allStaffTrainingHistorysByAppUserIDVM

    End Function


    ''' <summary>
    '''   Gets all StaffTrainingHistorys with a given AppRoleID.
    ''' </summary>
    ''' <remarks>Generated by CodeSmith</remarks>
    Public Shared Function GetAllStaffTrainingHistorysByAppRoleID(ByVal passedAppRoleID As Integer) _
    As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        ' Filters by role the same way. Calling this twice gives two separate collections whose
        ' view models wrap whichever model objects each query returns.
        Dim allStaffTrainingHistorysByAppRoleIDModel As IList(Of Tormevo.Model.StaffTrainingHistory) = Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorysByAppRoleID(passedAppRoleID)
        Dim allStaffTrainingHistorysByAppRoleIDVM As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM) = New ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        For Each StaffTrainingHistoryItem In allStaffTrainingHistorysByAppRoleIDModel
            allStaffTrainingHistorysByAppRoleIDVM.Add(New StaffTrainingHistoryVM(StaffTrainingHistoryItem))
        Next

        Return allStaffTrainingHistorysByAppRoleIDVM

    End Function


    ''' <summary>
    '''   Gets all StaffTrainingHistorys with a given StaffTrainingTypeID.
    ''' </summary>
    ''' <remarks>Generated by CodeSmith</remarks>
    Public Shared Function GetAllStaffTrainingHistorysByStaffTrainingTypeID(ByVal passedTrainingTypeID As Integer) _
    As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        ' The parameter is named passedTrainingTypeID but is sent to the StaffTrainingTypeID query
        ' exactly as given.
        Dim allStaffTrainingHistorysByStaffTrainingTypeIDModel As IList(Of Tormevo.Model.StaffTrainingHistory) = Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorysByStaffTrainingTypeID(passedTrainingTypeID)
        Dim allStaffTrainingHistorysByStaffTrainingTypeIDVM As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM) = New ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        For Each StaffTrainingHistoryItem In allStaffTrainingHistorysByStaffTrainingTypeIDModel
            allStaffTrainingHistorysByStaffTrainingTypeIDVM.Add(New StaffTrainingHistoryVM(StaffTrainingHistoryItem))
        Next

        Return allStaffTrainingHistorysByStaffTrainingTypeIDVM

    End Function


    ''' <summary>
    '''   Gets all StaffTrainingHistorys with a given StaffEventStaffID.
    ''' </summary>
    ''' <remarks>Generated by CodeSmith</remarks>
    Public Shared Function GetAllStaffTrainingHistorysByStaffEventStaffID(ByVal passedStaffEventStaffID As Integer) _
    As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        ' Takes a plain Integer, so it can match only records whose nullable StaffEventStaffID
        ' holds a value.
        Dim allStaffTrainingHistorysByStaffEventStaffIDModel As IList(Of Tormevo.Model.StaffTrainingHistory) = Tormevo.Model.StaffTrainingHistory.GetAllStaffTrainingHistorysByStaffEventStaffID(passedStaffEventStaffID)
        Dim allStaffTrainingHistorysByStaffEventStaffIDVM As ThreadSafeObservableCollection(Of StaffTrainingHistoryVM) = New ThreadSafeObservableCollection(Of StaffTrainingHistoryVM)

        For Each StaffTrainingHistoryItem In allStaffTrainingHistorysByStaffEventStaffIDModel
            allStaffTrainingHistorysByStaffEventStaffIDVM.Add(New StaffTrainingHistoryVM(StaffTrainingHistoryItem))
        Next

        Return allStaffTrainingHistorysByStaffEventStaffIDVM

    End Function

#End Region


End Class
