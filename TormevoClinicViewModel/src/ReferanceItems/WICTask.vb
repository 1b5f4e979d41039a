Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Namespace ReferanceItems
''' <summary>
''' Wraps a Model.WICTask for binding. Most properties read and write the model through
''' ReferanceItem and raise a change notification on set. The wrapper fields are filled in
''' InitializeNavigationProperties, and PageIsDirty records unsaved edits from status changes and
''' comment events.
''' </summary>
Public Class WICTask
    Inherits ReferanceItemBase(Of Model.WICTask)
    ''' <summary>
    ''' Both name fields are written only in InitializeNavigationProperties. Setting AppUserID or
    ''' Staff later does not refresh them, so they keep the names taken from the navigation objects
    ''' loaded at that time.
    ''' </summary>
    Private m_TaskedAppUserFirstName As String
    Private m_TaskedAppUserLastName As String
    ''' <summary>
    ''' Holds the wrapper built from the model's WICTaskType, or Nothing when the model had none.
    ''' GetNavigationViewModel calls through it, so it must be set before navigating.
    ''' </summary>
    Private m_WicTaskType As WICTaskType
    Private m_IsStatusChanged As Boolean = False
    ''' <summary>
    ''' Set to True by IsStatusChanged and by comment events. Nothing in this class sets it back to
    ''' False; only callers of PageIsDirty can clear it.
    ''' </summary>
    Private m_PageIsDirty As Boolean





    ''' <summary>
    ''' The model goes to the base, and every pass-through property below reads it back as
    ''' ReferanceItem.
    ''' </summary>
    Public Sub New(ByVal wICTask As Model.WICTask)
        MyBase.New(wICTask)

    End Sub


    ''' <summary>
    ''' Runs from the base constructor before this class's field initializers. A field assigned here
    ''' must have no initializer, or the initializer resets it afterwards.
    ''' </summary>
    Public Overrides Sub InitializeNavigationProperties()
        ' The base's own navigation setup runs before the wrappers here are built.
        MyBase.InitializeNavigationProperties()
        If ReferanceItem.WICTaskType IsNot Nothing Then
            ' Assigning through the property raises WicTaskType, and a new wrapper is created on
            ' each call.
            Me.WicTaskType = New WICTaskType(ReferanceItem.WICTaskType)
        Else
            Me.WicTaskType = Nothing
        End If

        ' AppUser takes precedence over AppStaff. With neither present, both name fields stay
        ' Nothing.
        If ReferanceItem.AppUser IsNot Nothing Then
            ' When AppUser is present, its Person must be loaded too, or this line throws
            ' NullReferenceException.
            m_TaskedAppUserFirstName = ReferanceItem.AppUser.Person.FirstName
            m_TaskedAppUserLastName = ReferanceItem.AppUser.Person.LastName
        ElseIf ReferanceItem.AppStaff IsNot Nothing Then
            m_TaskedAppUserFirstName = ReferanceItem.AppStaff.Person.FirstName
            m_TaskedAppUserLastName = ReferanceItem.AppStaff.Person.LastName
        Else
            m_TaskedAppUserFirstName = Nothing
            m_TaskedAppUserLastName = Nothing
        End If
    End Sub

    Public ReadOnly Property TaskedAppUserFirstName() As String
        Get
            Return m_TaskedAppUserFirstName
        End Get
    End Property

    Public ReadOnly Property TaskedAppUserLastName() As String
        Get
            Return m_TaskedAppUserLastName
        End Get
    End Property

    ''' <summary>
    ''' Example: AppUserID = 5 and Staff = 12 gives 5. AppUserID = Nothing and Staff = 12 gives 12.
    ''' Both Nothing gives 0. This reads the ID columns, while the name fields come from the AppUser
    ''' and AppStaff navigation objects.
    ''' </summary>
    Public ReadOnly Property TaskedAppUserID() As Integer
        Get
            ' Uses AppUserID when it has a value, otherwise Staff, and 0 when neither has one.
            Return If(AppUserID, If(Staff, 0))
        End Get
    End Property

    ''' <summary>
    ''' The setter raises only AppUserID. No notification is raised for TaskedAppUserID, so bindings
    ''' to it do not refresh after this changes.
    ''' </summary>
    Public Property AppUserID As Nullable(Of Integer)
        Get
            Return ReferanceItem.AppUserID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.AppUserID = value
            RaisePropertyChanged("AppUserID")
        End Set
    End Property
    Public Property Staff As Nullable(Of Integer)
        Get
            Return ReferanceItem.Staff
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.Staff = value
            RaisePropertyChanged("Staff")
        End Set
    End Property

    ''' <summary>
    ''' Only the model's ID changes here. The WicTaskType wrapper is not rebuilt, so
    ''' GetNavigationViewModel still uses the type wrapped at initialization.
    ''' </summary>
    Public Property WICTaskTypeID As Integer
        Get
            Return ReferanceItem.WICTaskTypeID
        End Get
        Set(ByVal value As Integer)
            ReferanceItem.WICTaskTypeID = value
            RaisePropertyChanged("WICTaskTypeID")
        End Set
    End Property
    Public Property WarehouseID As Nullable(Of Integer)
        Get
            Return ReferanceItem.WarehouseID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.WarehouseID = value
            RaisePropertyChanged("WarehouseID")
        End Set
    End Property
    Public Property WICTaskPriorityLevelID As Integer
        Get
            Return ReferanceItem.WICTaskPriorityLevelID
        End Get
        Set(ByVal value As Integer)
            ReferanceItem.WICTaskPriorityLevelID = value
            RaisePropertyChanged("WICTaskPriorityLevelID")
        End Set
    End Property
    Public Property StateAgencyID As Nullable(Of Integer)
        Get
            Return ReferanceItem.StateAgencyID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.StateAgencyID = value
            RaisePropertyChanged("StateAgencyID")
        End Set
    End Property
    Public Property LocalAgencyID As Nullable(Of Integer)
        Get
            Return ReferanceItem.LocalAgencyID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.LocalAgencyID = value
            RaisePropertyChanged("LocalAgencyID")
        End Set
    End Property
    Public Property ClinicID As Nullable(Of Integer)
        Get
            Return ReferanceItem.ClinicID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.ClinicID = value
            RaisePropertyChanged("ClinicID")
        End Set
    End Property
    ''' <summary>
    ''' This and TaskStatus both write the model, but each setter raises a notification only for its
    ''' own name.
    ''' </summary>
    Public Property WICTaskStatusID As Integer
        Get
            Return ReferanceItem.WICTaskStatusID
        End Get
        Set(ByVal value As Integer)
            ReferanceItem.WICTaskStatusID = value
            RaisePropertyChanged("WICTaskStatusID")
        End Set
    End Property
    Public Property StaffEducationID As Nullable(Of Integer)
        Get
            Return ReferanceItem.StaffEducationID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.StaffEducationID = value
            RaisePropertyChanged(NameOf(StaffEducationID))
        End Set
    End Property

    Public Property StaffTrainingHistoryID As Nullable(Of Integer)
        Get
            Return ReferanceItem.StaffTrainingHistoryID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.StaffTrainingHistoryID = value
            RaisePropertyChanged("StaffTrainingHistoryID")
        End Set
    End Property
    Public Property InventoryTransferRequestID As Nullable(Of Integer)
        Get
            Return ReferanceItem.InventoryTransferRequestID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.InventoryTransferRequestID = value
            RaisePropertyChanged("InventoryTransferRequestID")
        End Set
    End Property

    Public Property CustomerServiceIssueID As Nullable(Of Integer)
        Get
            Return ReferanceItem.CustomerServiceIssueID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.CustomerServiceIssueID = value
            RaisePropertyChanged("CustomerServiceIssueID")
        End Set
    End Property

    Public Property AppRoleID As Nullable(Of Integer)
        Get
            Return ReferanceItem.AppRoleID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.AppRoleID = value
            RaisePropertyChanged("AppRoleID")
        End Set
    End Property


    ''' <summary>
    ''' Replacing the wrapper does not change WICTaskTypeID on the model. It only changes which type
    ''' GetNavigationViewModel uses.
    ''' </summary>
    Public Property WicTaskType As WICTaskType
        Get
            Return m_WicTaskType
        End Get
        Set(ByVal value As WICTaskType)
            m_WicTaskType = value
            RaisePropertyChanged("WicTaskType")
        End Set
    End Property


    ''' <summary>
    ''' This and the next three properties read model navigation properties, so WICTaskPriorityLevel
    ''' and WICTaskType must be loaded.
    ''' </summary>
    Public ReadOnly Property TaskPrority As String
        Get
            Return ReferanceItem.WICTaskPriorityLevel.Name
        End Get
    End Property

    Public ReadOnly Property TaskType As String
        Get
            Return ReferanceItem.WICTaskType.Description
        End Get
    End Property

    Public ReadOnly Property TaskTypeId() As Integer
        Get
            ' Taken from the loaded WICTaskType object, not from WICTaskTypeID.
            Return ReferanceItem.WICTaskType.ID
        End Get
    End Property

    Public Property DueDate As Nullable(Of DateTime)
        Get
            Return ReferanceItem.DueDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ReferanceItem.DueDate = value
            RaisePropertyChanged("DueDate")
        End Set
    End Property


    ''' <summary>
    ''' The model's status object is exposed as it is; no wrapper is built around it.
    ''' </summary>
    Public Property TaskStatus As WICTaskStatus
        Get
            Return ReferanceItem.WICTaskStatus
        End Get
        Set(ByVal value As WICTaskStatus)
            ReferanceItem.WICTaskStatus = value
            RaisePropertyChanged("TaskStatus")
        End Set
    End Property

    Public ReadOnly Property Description As String
        Get
            Return ReferanceItem.Description
        End Get
    End Property

    Public ReadOnly Property VendorID As Integer
        Get
            ' A missing vendor ID reads as 0.
            Return If(ReferanceItem.VendorID.HasValue, ReferanceItem.VendorID.Value, 0)
        End Get

    End Property

    ''' <summary>
    ''' As with VendorID, a missing value and a stored 0 both read as 0.
    ''' </summary>
    Public ReadOnly Property VendorRelatedID As Integer
        Get
            Return If(ReferanceItem.VendorRelatedID.HasValue, ReferanceItem.VendorRelatedID.Value, 0)
        End Get

    End Property

    Public ReadOnly Property StateAccountingExpenseReportID() As Nullable(Of Integer)
        Get
            Return ReferanceItem.StateAccountingExpenseReportID
        End Get
    End Property

    ''' <summary>
    ''' This also reads the model's WICTaskType, so that navigation object must be loaded for this
    ''' property as well.
    ''' </summary>
    Public ReadOnly Property NavPageID As Nullable(Of Integer)
        Get
            Return ReferanceItem.WICTaskType.NavPageID
        End Get
    End Property


    ''' <summary>
    ''' Each read looks the reviewer up again through Model.AppUser.GetUser. The user name is not
    ''' kept between reads.
    ''' </summary>
    Public ReadOnly Property UnderReviewedBy() As String
        Get
            If ReferanceItem.UnderReviewedByUserID.HasValue Then
                Return Model.AppUser.GetUser(ReferanceItem.UnderReviewedByUserID.Value).UserName
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property IsStatusChanged() As Boolean
        Get
            Return m_IsStatusChanged
        End Get
        Set(ByVal value As Boolean)
            ' Setting True marks the page dirty; setting False leaves PageIsDirty as it is.
            If value = True Then
                PageIsDirty = True ' We want to enable the save buttons
            End If
            ' The notification is raised on every assignment, even when the value is unchanged.
            m_IsStatusChanged = value
            RaisePropertyChanged("IsStatusChanged")
        End Set
    End Property

    Public Property AssignmentDate As DateTime
        Get
            Return ReferanceItem.AssignmentDate
        End Get
        Set(ByVal value As DateTime)
            ReferanceItem.AssignmentDate = value
            RaisePropertyChanged("AssignmentDate")
        End Set
    End Property

    Public Property CompletionDate As Nullable(Of DateTime)
        Get
            Return ReferanceItem.CompletionDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ReferanceItem.CompletionDate = value
            RaisePropertyChanged("CompletionDate")
        End Set
    End Property

    ''' <summary>
    ''' The setter always stores a value, so a reviewer cannot be cleared through this property. No
    ''' notification is raised for UnderReviewedBy when this changes.
    ''' </summary>
    Public Property UnderReviewedByUserID As Integer
        Get
            ' Reads .Value, so it must only be read when a reviewer ID is set. UnderReviewedBy
            ' checks this first.
            Return ReferanceItem.UnderReviewedByUserID.Value
        End Get
        Set(ByVal value As Integer)
            ReferanceItem.UnderReviewedByUserID = value
            RaisePropertyChanged("UnderReviewedByUserID")
        End Set
    End Property

    Public Property AppUserAppRoleClinicApprovalID() As Nullable(Of Integer)
        Get
            Return ReferanceItem.AppUserAppRoleClinicApprovalID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            ReferanceItem.AppUserAppRoleClinicApprovalID = value
            RaisePropertyChanged("AppUserAppRoleClinicApprovalID")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other setters, this one raises no PropertyChanged, so a binding on PageIsDirty
    ''' does not see updates.
    ''' </summary>
    Public Property PageIsDirty() As Boolean
        Get
            Return m_PageIsDirty
        End Get
        Set(ByVal value As Boolean)
            m_PageIsDirty = value
        End Set
    End Property

    Public ReadOnly Property StateAccountingExpenseReport() As StateAccountingExpenseReport
        Get
            Return ReferanceItem.StateAccountingExpenseReport
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until ThreadedCommentsVM is first read. NotifyThreadedCommentsUpdated checks
    ''' this before using it.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            ' Built once, on first read. When the task already has a thread, the model passed in
            ' carries only its ID. The handlers are attached once, together with the creation.
            If m_ThreadedCommentsVM Is Nothing Then
                If ReferanceItem.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread() With {.ID = ReferanceItem.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            ' Later reads return the same instance, so the three event handlers are never attached
            ' twice.
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Only ever sets the dirty flag; it never clears it.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        ' The decision comes from the comments view model's own PageIsDirty, not from commentItem.
        ' A comment event that leaves that flag False changes nothing here.
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then
                PageIsDirty = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs WicTaskType, which is set only when the model's WICTaskType was present at
    ''' initialization.
    ''' </summary>
    Public Function GetNavigationViewModel() As ViewModelBase
        ' Passes this task to the type wrapper. The wrapper joins the executing assembly's name
        ' and NavPage.ViewModel with a dot and creates that type by reflection. For example, an
        ' assembly named "A" and a ViewModel value of "Pages.TaskPage" give "A.Pages.TaskPage".
        ' The wrapper then assigns this task to the new view model's Task property.
        Return WicTaskType.GetNavigatonViewModel(Me)
    End Function
End Class
End Namespace
