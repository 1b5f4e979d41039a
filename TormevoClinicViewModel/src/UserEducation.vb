' Loads one user's staff education records once, in the constructor, and wraps each in a
' UserEducationDetails row shown as an ObservableCollection. Add and Edit build a separate
' UserEducationDetails, show it as a popup, and subscribe to its RefreshUserEducations event,
' which puts the returned record back into the list. Delete asks for confirmation first and
' removes the row only if the stored delete succeeds. Opening another user's records turns on
' approval mode, which blocks adding and locks the edit popup. A WIC task set by the caller goes
' only to the popup for its matching record, and is cleared when that popup raises WICTaskClosed.
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.RelayCommand

Public Class UserEducation
    Inherits ViewModelBase

#Region "ModelProperty"

    Private m_AppUser As AppUser
    Private m_UserEducations As ObservableCollection(Of UserEducationDetails)
    Private m_UserEducationTitle As String
    Private m_SelectedEducationDetails As UserEducationDetails
    ''' <summary>
    ''' Holds the popup view model; a new instance replaces it on every add or edit.
    ''' </summary>
    Private m_EducationDetailsVM As UserEducationDetails
    ''' <summary>
    ''' Turned on by the AppUserID constructor when the ID is not the logged-in user's; the public
    ''' setter can also change it later.
    ''' </summary>
    Private m_IsInApprovalMode As Boolean = False
    ''' <summary>
    ''' Supplied from outside after construction; its StaffEducationID picks the one record whose
    ''' edit popup receives it.
    ''' </summary>
    Private m_AssociatedWICTask As WICTask

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Opens a chosen user's records, and the page may belong to someone other than the logged-in
    ''' user.
    ''' </summary>
    Sub New(ByVal AppUserID As Integer)

        m_AppUser = AppUser.GetUser(AppUserID)
        m_UserEducationTitle = m_AppUser.Person.FullName + " Education Details"

        Dim l_UserEducations As List(Of StaffEducation) = StaffEducation.GetStaffEducationByAppUserID(AppUserID)
        ' Each StaffEducation gets its own wrapper, so rows and model records match one to one.
        m_UserEducations = New ObservableCollection(Of UserEducationDetails)(From x As StaffEducation In l_UserEducations Select New UserEducationDetails(x))
        MessageBoxVM = New MessageBoxVM()

        ' When the ID differs from the logged-in user's, approval mode is on, which
        ' AddCommand_CanExecute, the edit popup lock and RefreshUserEducations all read.
        If AppUser.LoggedInUser.ID <> AppUserID Then

            m_IsInApprovalMode = True

        End If

        If m_UserEducations.Count > 0 Then
            ' This constructor disables delete on every loaded row whatever its status, unlike the
            ' parameterless one, which disables only closed rows.
            For Each item As UserEducationDetails In m_UserEducations
                item.IsDeleteEnabled = False
            Next
        End If

        Initialize()

    End Sub

    '**************************************************************************
    ' Purpose	    : It construct the logged in users education details
    '               : Disables the delete button for closed education entries
    ' Parameters	: NA
    '************************************************************************** 
    Sub New()

        ' Opens the logged-in user's own records, so approval mode stays False.
        m_AppUser = AppUser.LoggedInUser
        m_UserEducationTitle = m_AppUser.Person.FullName + " Education Details"

        Dim l_UserEducations As List(Of StaffEducation) = StaffEducation.GetStaffEducationByAppUserID(m_AppUser.ID)
        m_UserEducations = New ObservableCollection(Of UserEducationDetails)(From x As StaffEducation In l_UserEducations Select New UserEducationDetails(x))
        MessageBoxVM = New MessageBoxVM()

        If m_UserEducations.Count > 0 Then
            For Each item As UserEducationDetails In m_UserEducations
                ' Only rows whose status is Approved or Denied lose delete; rows in any other
                ' status keep the flag the wrapper set.
                If item.SelectedStatus.ID = StaffEducationStatus.Approved OrElse item.SelectedStatus.ID = StaffEducationStatus.Denied Then
                    item.IsDeleteEnabled = False
                End If
            Next
        End If

        Initialize()

    End Sub

    Private Sub Initialize()

        ' Both constructors end here, so each instance points its help at the education management
        ' topic.
        Me.HelpLink = Help.Manage_Education

    End Sub


#End Region


#Region "View Bound Properties"

    '**************************************************************************
    ' Purpose	    : To get the UserEducations title
    ' Parameters	: NA
    '************************************************************************** 
    Public ReadOnly Property UserEducationTitle() As String
        Get
            Return m_UserEducationTitle
        End Get
    End Property

    Public Property UserEducations() As ObservableCollection(Of UserEducationDetails)
        Get
            ' Every read rebuilds the collection sorted by StartDate, newest first, and stores it
            ' back in the field, so a reference held from an earlier read is not the current list.
            ' For example, rows starting in 2021 and 2019 with a 2020 row appended read back as
            ' 2021, 2020, 2019.
            m_UserEducations = New ObservableCollection(Of UserEducationDetails)(From x As UserEducationDetails In m_UserEducations Order By x.StartDate Descending)
            Return m_UserEducations
        End Get
        Set(ByVal value As ObservableCollection(Of UserEducationDetails))
            ' Assigning raises the change notice, but the next read still replaces this instance
            ' with a sorted copy.
            m_UserEducations = value
            RaisePropertyChanged("UserEducations")

        End Set
    End Property

    Public Property SelectedEducationDetails() As UserEducationDetails
        Get
            Return m_SelectedEducationDetails
        End Get
        Set(ByVal value As UserEducationDetails)
            m_SelectedEducationDetails = value
            RaisePropertyChanged("SelectedEducationDetails")

        End Set
    End Property

    Public Property EducationDetailsVM() As UserEducationDetails
        Get
            Return m_EducationDetailsVM
        End Get
        Set(ByVal value As UserEducationDetails)
            m_EducationDetailsVM = value
            RaisePropertyChanged("EducationDetailsVM")

        End Set
    End Property

    Public Property IsInApprovalMode() As Boolean
        Get
            Return m_IsInApprovalMode
        End Get
        Set(ByVal value As Boolean)
            m_IsInApprovalMode = value
            RaisePropertyChanged("IsInApprovalMode")

        End Set
    End Property

    Public Property AssociatedWICTask() As WICTask
        Get
            Return m_AssociatedWICTask
        End Get
        Set(ByVal value As WICTask)
            m_AssociatedWICTask = value
            RaisePropertyChanged("AssociatedWICTask")
        End Set
    End Property

#End Region

#Region "Commands"

    '**************************************************************************
    ' Desc          : Handles when the user clicks the Cancel button.
    '************************************************************************** 
    Private Sub OnCancel(ByVal Obj As Object)
        '********************New Code for Navigation Panel********************
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        '*********************************************************************
    End Sub

    '**************************************************************************
    ' Purpose	    : A command invoked when the Education Add Button is clicked
    ' Parameters	: NA
    '************************************************************************** 
    Public ReadOnly Property AddCommand() As ICommand
        Get
            ' Each read makes a new RelayCommand; adding is allowed only when
            ' AddCommand_CanExecute is True.
            Return New RelayCommand(AddressOf OnAddEducationDetails, AddressOf AddCommand_CanExecute)
        End Get
    End Property

    '**************************************************************************
    ' Purpose	    : A command invoked when the Education Delete Button is clicked
    ' Parameters	: NA
    '************************************************************************** 
    Public ReadOnly Property DeleteCommand() As ICommand
        Get
            ' Enablement comes from DeleteCommand_CanExecute; the actual delete waits for
            ' confirmation in OnDeleteConfirmation.
            Return New RelayCommand(AddressOf OnDeleteEducationDetails, AddressOf DeleteCommand_CanExecute)
        End Get
    End Property

    '**************************************************************************
    ' Purpose       : command invoked when the Edit Button is clicked
    '               : Users with update access can edit (hence, allow for deletions) anyone's entries
    ' Parameters    : NA
    '************************************************************************** 
    Public ReadOnly Property EditCommand() As ICommand
        Get
            ' The command parameter is ignored; only ManageLicensure update access decides.
            ' Approval mode is not checked here, so editing stays possible there, but the popup is
            ' locked.
            Return New RelayCommand(AddressOf OnEditEducationDetails, Function(CanEditorDelete As Object) As Boolean
                                                                          Return SecurityManager.HasUpdateAccess(AppPermission.Code.ManageLicensure, True)
                                                                      End Function)
        End Get
    End Property

    '**************************************************************************
    ' Purpose       : Command invoked when the Cancel button is clicked
    ' Parameters    : NA
    '************************************************************************** 
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    '**************************************************************************
    ' Purpose	    : On edit education details
    '               : Hides the delete button in popup for closed education entries
    ' Parameters	: Object Parameters
    '************************************************************************** 
    Private Sub OnEditEducationDetails(ByVal param As Object)

        ' Builds a new wrapper around the selected row's model object instead of passing the row
        ' itself. SelectedEducationDetails must not be Nothing, or this line throws
        ' NullReferenceException.
        Dim l_EducationDetails As New UserEducationDetails(SelectedEducationDetails.ModelEducation)
        l_EducationDetails.MessageBoxVM = MessageBoxVM
        ' Starts from the row's own delete flag; the check below can only clear it, never set it.
        l_EducationDetails.IsDeleteEnabled = SelectedEducationDetails.IsDeleteEnabled


        l_EducationDetails.AppPermissionCode = AppPermission.Code.ManageLicensure


        'Reason to hide delete button in popup for closed education entries
        If l_EducationDetails.SelectedStatus.ID = StaffEducationStatus.Denied OrElse l_EducationDetails.SelectedStatus.ID = StaffEducationStatus.Approved OrElse m_IsInApprovalMode Then
            l_EducationDetails.IsDeleteEnabled = False
            l_EducationDetails.AllowDetailsModification = False
        End If


        ' Removing before adding keeps at most one subscription of this handler on the popup.
        RemoveHandler l_EducationDetails.RefreshUserEducations, AddressOf RefreshUserEducations
        AddHandler l_EducationDetails.RefreshUserEducations, AddressOf RefreshUserEducations

        ' AndAlso stops the ID compare when no task is set; the task goes only to the record whose
        ' ID equals its StaffEducationID.
        If AssociatedWICTask IsNot Nothing AndAlso SelectedEducationDetails.ModelEducation.ID = AssociatedWICTask.StaffEducationID Then
            l_EducationDetails.AssociatedWICTask = AssociatedWICTask
            RemoveHandler l_EducationDetails.WICTaskClosed, AddressOf DisposeWICTask
            AddHandler l_EducationDetails.WICTaskClosed, AddressOf DisposeWICTask
        End If

        ' The popup view model is set and announced first, and only then is ShowPopup turned on,
        ' so the view opens the new instance.
        EducationDetailsVM = l_EducationDetails
        EducationDetailsVM.ShowPopup = True

    End Sub

    Private Sub DisposeWICTask()

        ' Going through the property raises the change notice; afterwards no later edit popup
        ' receives the task.
        Me.AssociatedWICTask = Nothing

    End Sub

    '**************************************************************************
    ' Purpose	    : Add education details
    ' Parameters	: Object Parameters
    '************************************************************************** 
    Private Sub OnAddEducationDetails(ByVal param As Object)

        ' A new record is created for the page's user, taken from m_AppUser, not for whoever is
        ' logged in.
        Dim l_EducationDetails As New UserEducationDetails(Me.m_AppUser.ID)
        l_EducationDetails.MessageBoxVM = MessageBoxVM
        l_EducationDetails.AppPermissionCode = AppPermission.Code.ManageLicensure


        ' The same handler as Edit receives the saved record, so adds and updates go back into the
        ' list the same way.
        RemoveHandler l_EducationDetails.RefreshUserEducations, AddressOf RefreshUserEducations
        AddHandler l_EducationDetails.RefreshUserEducations, AddressOf RefreshUserEducations

        EducationDetailsVM = l_EducationDetails
        EducationDetailsVM.ShowPopup = True

    End Sub

    '**************************************************************************
    ' Purpose	    : Handle the event raised from Education Details. This event is raised when Add or Update is clickedon EducationDetailsView
    '                 for a record
    '               : IsDeleteEnabled disabled for closed education entries
    ' Parameters	: EducationDetails has the record detail - Either newly added/edited
    '************************************************************************** 
    Private Sub RefreshUserEducations(ByVal EducationDetails As UserEducationDetails)

        'Remove the already existing record
        Dim l_UserEducationDetail As UserEducationDetails = (From x As UserEducationDetails In Me.UserEducations Where x.ModelEducation.ID = EducationDetails.ModelEducation.ID).FirstOrDefault
        ' The match is by model ID. If no row has that ID, nothing is removed and the record is
        ' only added.
        If l_UserEducationDetail IsNot Nothing Then
            UserEducations.Remove(l_UserEducationDetail)
        End If

        ' Applies the same lock rule as the edit popup, so a record that was just approved or
        ' denied loses delete in the list.
        If EducationDetails.SelectedStatus.ID = StaffEducationStatus.Approved OrElse EducationDetails.SelectedStatus.ID = StaffEducationStatus.Denied OrElse m_IsInApprovalMode Then
            EducationDetails.IsDeleteEnabled = False

        End If

        ' Add goes through the getter, which sorts before appending; the new row takes its date
        ' position only on the next read.
        UserEducations.Add(EducationDetails)
        ' The notice makes the view read the property again, which re-sorts the list with the new
        ' row included.
        RaisePropertyChanged("UserEducations")

    End Sub

    '**************************************************************************
    ' Purpose	    : Delete button command invoked when user clicks on Delete button
    ' Parameters	: Object Param
    '************************************************************************** 
    Private Sub OnDeleteEducationDetails(ByVal Param As Object)

        ' The answer comes back asynchronously to OnDeleteConfirmation; nothing is deleted here.
        ShowMessageBox(StringTable.StaffEducation.InformationalMessages.EducationDeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)
    End Sub

    '**************************************************************************
    ' Purpose	    : Delete confirmation button with Yes and No command
    ' Parameters	: Object parameters
    '************************************************************************** 
    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Any answer other than Yes leaves the record and the list unchanged and posts no message.
        If e.Result = MessageBoxResult.Yes Then
            Dim l_blnResult As Boolean
            ' An ID of 0 is never passed to Delete, so the result stays False and the fail message
            ' is posted, and the row stays in the list.
            If Me.SelectedEducationDetails.ModelEducation.ID <> 0 Then
                ' The model's Delete return value alone decides whether the row is removed and
                ' which message is posted.
                l_blnResult = Me.SelectedEducationDetails.ModelEducation.Delete()
            End If
            ' The row is removed only when the stored delete succeeded.
            If l_blnResult = True Then
                ' Remove reads the getter, which makes a fresh sorted collection, and then takes
                ' out the same row object by reference.
                Me.UserEducations.Remove(Me.SelectedEducationDetails)
                RaisePropertyChanged("UserEducations")
            End If
            ' Both success and failure are posted with the Informational type; only the message
            ' text differs.
            If l_blnResult = True Then
                PostStatusMessage(StringTable.StaffEducation.InformationalMessages.DeleteSuccess, Events.StatusMessageTypeEnum.Informational)
            Else
                PostStatusMessage(StringTable.StaffEducation.InformationalMessages.DeleteFail, Events.StatusMessageTypeEnum.Informational)
            End If
        End If

    End Sub

#Region "Command Enablement"

    Private Function AddCommand_CanExecute() As Boolean
        ' Blocked both in approval mode and on a read-only page, so reviewers cannot add records
        ' for the user they are reviewing.
        Return Not IsInApprovalMode AndAlso Not PageIsReadOnly
    End Function

    Private Function DeleteCommand_CanExecute() As Boolean

        ' Unlike AddCommand_CanExecute, approval mode is not checked here; only a read-only page
        ' turns delete off.
        Return Not PageIsReadOnly

    End Function

#End Region

#End Region

End Class
