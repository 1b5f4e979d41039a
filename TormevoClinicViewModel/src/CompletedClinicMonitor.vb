' Shapes a finished clinic monitoring visit for display as a three-level tree: the monitor holds
' functional areas, and each area holds its task rows. Each level's collections are
' ObservableCollections that start empty with the object and can be replaced through their
' setters. Task rows look up their follow-up and assessment status names in the shared
' Tormevo.Model.Configuration.Current lists, and the closing user's name through AppUser.GetUser.
' These lookups run each time the property is read, so the results follow whatever IDs are
' currently set.
Imports System.Collections.ObjectModel

''' <summary>
''' Root of the tree; it adds only the list of areas to the inherited ClinicMonitoring data.
''' </summary>
Public Class CompletedClinicMonitor
    Inherits Tormevo.Model.ClinicMonitoring
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Starts as an empty collection, so the getter returns Nothing only if a caller has set it to
    ''' Nothing; replacing the collection raises no PropertyChanged.
    ''' </summary>
    Private m_MonitoringFunctionalAreas As New ObservableCollection(Of CompletedMonitoringFunctionalAreas)
    Public Property MonitoringFunctionalAreas As ObservableCollection(Of CompletedMonitoringFunctionalAreas)
        Get
            Return Me.m_MonitoringFunctionalAreas
        End Get
        Set(ByVal value As ObservableCollection(Of CompletedMonitoringFunctionalAreas))
            Me.m_MonitoringFunctionalAreas = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

End Class

''' <summary>
''' Middle level of the tree: a FunctionalAreas entry extended with a completion flag and its own
''' list of task rows.
''' </summary>
Public Class CompletedMonitoringFunctionalAreas
    Inherits FunctionalAreas


    Private m_IsCompleted As Boolean
    Public Property IsCompleted As Boolean
        Get
            Return Me.m_IsCompleted
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsCompleted = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty; as with the root's list, replacing the whole collection through the setter
    ''' raises no notification.
    ''' </summary>
    Private m_MonitoringTasks As New ObservableCollection(Of CompletedMonitoringTasks)
    Public Property MonitoringTasks As ObservableCollection(Of CompletedMonitoringTasks)
        Get
            Return Me.m_MonitoringTasks
        End Get
        Set(ByVal value As ObservableCollection(Of CompletedMonitoringTasks))
            Me.m_MonitoringTasks = value
        End Set
    End Property

End Class

''' <summary>
''' Leaf row for one task. Whoever builds the row fills the plain fields, while the status texts and
''' the closing user's name are computed from IDs when they are read.
''' </summary>
Public Class CompletedMonitoringTasks
    Inherits Tormevo.Model.ClinicMonitoringToMonitoringFunctionalAreaToClinicMonitoringTask


    Public Event HasFollowUpActionChanged()
    Public Event HasIsMonitoredChanged()

    Private m_IsCompleted As Boolean
    Public Property IsCompleted As Boolean
        Get
            Return Me.m_IsCompleted
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsCompleted = value
            ' Raised on every assignment, even when the value does not change, so handlers may see
            ' repeats.
            RaiseEvent HasIsMonitoredChanged()
        End Set
    End Property

    Private m_Name As String
    Public Property Name As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            Me.m_Name = value
        End Set
    End Property


    Private m_Description As String
    Public Property Description As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal value As String)
            Me.m_Description = value
        End Set
    End Property

    Private m_Status As String
    Public Property Status As String
        Get
            Return Me.m_Status
        End Get
        Set(ByVal value As String)
            Me.m_Status = value
        End Set
    End Property

    Private m_IsFollowUpAction As Boolean
    Public Property IsFollowUpAction As Boolean
        Get
            Return Me.m_IsFollowUpAction
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsFollowUpAction = value
        End Set
    End Property

    Private m_TaskStatus As String
    Public Property TaskStatus As String
        Get
            Return Me.m_TaskStatus
        End Get
        Set(ByVal value As String)
            Me.m_TaskStatus = value
        End Set
    End Property

    Private m_TaskFollowupStatus As String
    Public Property TaskFollowupStatus As String
        Get
            Return Me.m_TaskFollowupStatus
        End Get
        Set(ByVal value As String)
            Me.m_TaskFollowupStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no follow-up status has been chosen; FollowupStatus then returns Nothing
    ''' without consulting the configuration.
    ''' </summary>
    Private m_FollowupStatusID As Nullable(Of Integer)
    Public Property FollowupStatusID As Nullable(Of Integer)
        Get
            Return Me.m_FollowupStatusID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            Me.m_FollowupStatusID = value
        End Set
    End Property

    ''' <summary>
    ''' Maps FollowupStatusID to a configured status name: an ID of 3 gives the Name of the
    ''' configured entry whose ID is 3. A missing ID and an ID with no match both give Nothing, not
    ''' an empty string.
    ''' </summary>
    Public ReadOnly Property FollowupStatus As String
        Get

            If Not (Me.FollowupStatusID Is Nothing) Then

                ' The lookup runs on every read. FollowupStatusID should match one
                ' configured follow-up status: none gives Nothing, and more than one makes
                ' SingleOrDefault throw.
                Dim _Status = (From _s In Tormevo.Model.Configuration.Current.ClinicMonitoringFollowUpStatuses Where _s.ID = Me.m_FollowupStatusID Select _s).SingleOrDefault
                If _Status Is Nothing Then Return Nothing
                Return _Status.Name

            Else

                Return Nothing

            End If

        End Get

    End Property

    ''' <summary>
    ''' Resolves the inherited lkClinicMonitoringTaskAssessmentStatusID against the assessment
    ''' status list, so callers must handle Nothing for both unset and unknown IDs.
    ''' </summary>
    Public ReadOnly Property TaskAssessment As String
        Get


            If Not (Me.lkClinicMonitoringTaskAssessmentStatusID Is Nothing) Then

                ' Same rule as FollowupStatus: the ID should match one configured
                ' assessment status; none gives Nothing.
                Dim _Status = (From _s In Tormevo.Model.Configuration.Current.ClinicMonitoringTaskAssessmentStatuses Where _s.ID = Me.lkClinicMonitoringTaskAssessmentStatusID Select _s).SingleOrDefault
                If _Status Is Nothing Then Return Nothing
                Return _Status.Name

            Else

                Return Nothing

            End If

        End Get

    End Property

    Private m_ClosedDate As Nullable(Of Date)
    Public Property ClosedDate As Nullable(Of Date)
        Get
            Return Me.m_ClosedDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me.m_ClosedDate = value
        End Set
    End Property

    Private m_ClosedBy As String


    ''' <summary>
    ''' Unlike the two status texts, this returns String.Empty rather than Nothing when there is no
    ''' closing user.
    ''' </summary>
    Public ReadOnly Property ClosedBy As String
        Get

            ' The comparison is lifted over the nullable ID, and a Nothing result counts as false,
            ' so an unset ID takes the Else branch along with 0 and negative values; an ID of 12
            ' looks up user 12.
            If Me.ClosedByAppUserID > 0 Then

                ' A fresh GetUser call runs on each read, and .Value is reached only after the
                ' test above has confirmed that a value is present.
                Dim u = Tormevo.Model.AppUser.GetUser(Me.ClosedByAppUserID.Value)

                Return u.UserName

            Else

                Return String.Empty

            End If

        End Get
    End Property


End Class
