' Wraps one model AppUser for data binding. Scalar properties read and write straight through to
' the wrapped model and raise a change notification named after the property. The user type,
' person, default agencies, clinic and tasks are held as separate view-model objects that
' Initialize builds once from the model. Both constructors set the model first and then call
' Initialize, so a new constructor must do the same before anything reads those objects. Setting
' an ID property such as DefaultClinicID changes only the model value, and setting a wrapper
' property such as DefaultClinic changes only the wrapper, so the two can drift apart.
Imports Tormevo.Clinic.ViewModel.ReferanceItems
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Presentation.Events


Public Class AppUser_VM
    Inherits NotifyPropertyChangedBase

#Region "Private Members"

    ''' <summary>
    ''' Backing store for every scalar property; all getters and setters below go directly to this
    ''' object, so edits land on the model and nothing is kept locally.
    ''' </summary>
    Private m_ModelAppUser As AppUser
    ''' <summary>
    ''' Wrapper objects built in Initialize and replaced only through their property setters; none
    ''' of them is refreshed when the matching model ID changes.
    ''' </summary>
    Private m_AppUserType As AppUserType
    Private m_Person As Person
    Private m_DefaultStateAgency As StateAgencyVM
    Private m_DefaultLocalAgency As LocalAgencyVM
    Private m_DefaultClinic As ClinicVM
    Private m_WICTask As ReferanceItems.WICTask

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Fetches the user with the given ID from SecurityDataServiceWrapper, then builds the wrappers
    ''' from it.
    ''' </summary>
    Public Sub New(ByVal ID As Integer)
        Dim Service As New Tormevo.ProxyService.SecurityDataServiceWrapper

        m_ModelAppUser = Service.GetUser(ID)

        Initialize()

    End Sub


    ''' <summary>
    ''' Wraps a model user the caller already holds and keeps a reference to it, so edits made
    ''' through this view model show up on that same object.
    ''' </summary>
    Public Sub New(ModelAppUser As Tormevo.Model.AppUser)

        m_ModelAppUser = ModelAppUser
        Initialize()

    End Sub

    ''' <summary>
    ''' Builds every wrapper from the current model and raises a change notification for each one.
    ''' It is public, so calling it again after the model changes rebuilds all of them. It reads
    ''' members of the model, so the model must not be Nothing.
    ''' </summary>
    Public Sub Initialize()

        ' Finds the configured user type whose ID matches the model's AppUserTypeID.
        ' SingleOrDefault passes Nothing on to the lookup constructor when no type matches, and
        ' throws InvalidOperationException when more than one does.
        AppUserType = New Tormevo.Clinic.ViewModel.Lookup.AppUserType(Tormevo.Model.Configuration.Current.AppUserTypes.SingleOrDefault(Function(x) x.ID = Me.m_ModelAppUser.AppUserTypeID))

        ' Built from the whole model user, not from PersonID alone.
        Person = New Person(m_ModelAppUser)

        DefaultStateAgency = New StateAgencyVM(m_ModelAppUser.DefaultStateAgency)
        DefaultLocalAgency = New LocalAgencyVM(m_ModelAppUser.DefaultLocalAgency)
        DefaultClinic = New ClinicVM(m_ModelAppUser.DefaultClinic)

        ' The property is named WICTasks, but one WICTask object is built from the model's task
        ' data.
        WICTasks = New ReferanceItems.WICTask(m_ModelAppUser.WICTasks)

    End Sub

#End Region

#Region "Property method"


    Public Property ID As Integer
        Get
            Return m_ModelAppUser.ID
        End Get
        Set(value As Integer)
            m_ModelAppUser.ID = value
            ' The notification name must match the property name exactly, or bound controls will
            ' not refresh.
            Me.RaisePropertyChanged("ID")
        End Set
    End Property


    Public Property AppUserTypeID() As Integer
        Get
            Return m_ModelAppUser.AppUserTypeID
        End Get
        Set(value As Integer)
            ' Changing the ID does not rebuild the AppUserType wrapper, which still describes the
            ' type read in Initialize.
            m_ModelAppUser.AppUserTypeID = value
            Me.RaisePropertyChanged("AppUserTypeID")
        End Set
    End Property

    Public Property PersonID() As Integer?
        Get
            Return m_ModelAppUser.PersonID
        End Get
        Set(value As Integer?)
            ' The Person wrapper is not rebuilt here; Nothing means no linked person.
            m_ModelAppUser.PersonID = value
            Me.RaisePropertyChanged("PersonID")
        End Set
    End Property

    Public Property DefaultStateAgencyID() As Integer?
        Get
            Return m_ModelAppUser.DefaultStateAgencyID
        End Get
        Set(value As Integer?)
            ' Only the model ID changes; DefaultStateAgency keeps the object built in Initialize.
            m_ModelAppUser.DefaultStateAgencyID = value
            Me.RaisePropertyChanged("DefaultStateAgencyID")
        End Set
    End Property

    Public Property DefaultLocalAgencyID() As Integer?
        Get
            Return m_ModelAppUser.DefaultLocalAgencyID
        End Get
        Set(value As Integer?)
            m_ModelAppUser.DefaultLocalAgencyID = value
            Me.RaisePropertyChanged("DefaultLocalAgencyID")
        End Set
    End Property

    Public Property DefaultClinicID() As Integer?
        Get
            Return m_ModelAppUser.DefaultClinicID
        End Get
        Set(value As Integer?)
            m_ModelAppUser.DefaultClinicID = value
            Me.RaisePropertyChanged("DefaultClinicID")
        End Set
    End Property

    Public Property AppUserType As Tormevo.Clinic.ViewModel.Lookup.AppUserType
        Get
            Return m_AppUserType
        End Get
        Set(value As Tormevo.Clinic.ViewModel.Lookup.AppUserType)
            m_AppUserType = value
            Me.RaisePropertyChanged("AppUserType")
        End Set
    End Property

    Public Property Person() As Person
        Get
            Return m_Person
        End Get
        Set(value As Person)
            m_Person = value
            Me.RaisePropertyChanged("Person")
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_ModelAppUser.UserName
        End Get
        Set(value As String)
            m_ModelAppUser.UserName = value
            Me.RaisePropertyChanged("UserName")
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_ModelAppUser.Password
        End Get
        Set(value As String)
            ' The string is stored on the model exactly as given; this class does not transform
            ' it.
            m_ModelAppUser.Password = value
            Me.RaisePropertyChanged("Password")
        End Set
    End Property

    Public Property LastLoginDate() As DateTime?
        Get
            Return m_ModelAppUser.LastLoginDate
        End Get
        Set(value As DateTime?)
            m_ModelAppUser.LastLoginDate = value
            Me.RaisePropertyChanged("LastLoginDate")
        End Set
    End Property

    Public Property FailedAttempts() As Integer
        Get
            Return m_ModelAppUser.FailedAttempts
        End Get
        Set(value As Integer)
            ' Plain counter; nothing in this class ties it to IsAccountLocked or LockedDate.
            m_ModelAppUser.FailedAttempts = value
            Me.RaisePropertyChanged("FailedAttempts")
        End Set
    End Property

    Public Property PasswordExpiryDate() As DateTime?
        Get
            Return m_ModelAppUser.PasswordExpiryDate
        End Get
        Set(value As DateTime?)
            m_ModelAppUser.PasswordExpiryDate = value
            Me.RaisePropertyChanged("PasswordExpiryDate")
        End Set
    End Property

    Public Property IsAccountLocked() As Boolean
        Get
            Return m_ModelAppUser.IsAccountLocked
        End Get
        Set(value As Boolean)
            m_ModelAppUser.IsAccountLocked = value
            Me.RaisePropertyChanged("IsAccountLocked")
        End Set
    End Property

    Public Property IsPasswordReset() As Boolean
        Get
            Return m_ModelAppUser.IsPasswordReset
        End Get
        Set(value As Boolean)
            m_ModelAppUser.IsPasswordReset = value
            Me.RaisePropertyChanged("IsPasswordReset")
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return m_ModelAppUser.IsActive
        End Get
        Set(value As Boolean)
            m_ModelAppUser.IsActive = value
            Me.RaisePropertyChanged("IsActive")
        End Set
    End Property

    Public Property ResetPasswordExpiryDate() As DateTime?
        Get
            Return m_ModelAppUser.ResetPasswordExpiryDate
        End Get
        Set(value As DateTime?)
            m_ModelAppUser.ResetPasswordExpiryDate = value
            Me.RaisePropertyChanged("ResetPasswordExpiryDate")
        End Set
    End Property

    Public Property ResetPasswordID() As String
        Get
            Return m_ModelAppUser.ResetPasswordID
        End Get
        Set(value As String)
            m_ModelAppUser.ResetPasswordID = value
            Me.RaisePropertyChanged("ResetPasswordID")
        End Set
    End Property

    Public Property SecurityQuestionID() As Integer?
        Get
            Return m_ModelAppUser.SecurityQuestionID
        End Get
        Set(value As Integer?)
            m_ModelAppUser.SecurityQuestionID = value
            Me.RaisePropertyChanged("SecurityQuestionID")
        End Set
    End Property

    Public Property SecurityQuestionAnswer() As String
        Get
            Return m_ModelAppUser.SecurityQuestionAnswer
        End Get
        Set(value As String)
            m_ModelAppUser.SecurityQuestionAnswer = value
            Me.RaisePropertyChanged("SecurityQuestionAnswer")
        End Set
    End Property

    Public Property LockedDate() As DateTime?
        Get
            Return m_ModelAppUser.LockedDate
        End Get
        Set(value As DateTime?)
            m_ModelAppUser.LockedDate = value
            Me.RaisePropertyChanged("LockedDate")
        End Set
    End Property

    Public Property InactiveDate() As DateTime?
        Get
            Return m_ModelAppUser.InactiveDate
        End Get
        Set(value As DateTime?)
            m_ModelAppUser.InactiveDate = value
            Me.RaisePropertyChanged("InactiveDate")
        End Set
    End Property

    Public Property StartDate() As DateTime
        Get
            Return m_ModelAppUser.StartDate
        End Get
        Set(value As DateTime)
            ' StartDate is required, while EndDate below is nullable, so an open-ended user has an
            ' EndDate of Nothing.
            m_ModelAppUser.StartDate = value
            Me.RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property EndDate() As DateTime?
        Get
            Return m_ModelAppUser.EndDate
        End Get
        Set(value As DateTime?)
            m_ModelAppUser.EndDate = value
            Me.RaisePropertyChanged("EndDate")
        End Set
    End Property

    ''' <summary>
    ''' Three states: True, False, or Nothing when no value is set.
    ''' </summary>
    Public Property InternalAuthentication() As Boolean?
        Get
            Return m_ModelAppUser.InternalAuthentication
        End Get
        Set(value As Boolean?)
            m_ModelAppUser.InternalAuthentication = value
            Me.RaisePropertyChanged("InternalAuthentication")
        End Set
    End Property

    Public Property ForceInternalAuthentication() As Boolean
        Get
            Return m_ModelAppUser.ForceInternalAuthentication

        End Get
        Set(value As Boolean)
            m_ModelAppUser.ForceInternalAuthentication = value
            Me.RaisePropertyChanged("ForceInternalAuthentication")
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return m_ModelAppUser.EmailAddress
        End Get
        Set(value As String)
            m_ModelAppUser.EmailAddress = value
            Me.RaisePropertyChanged("EmailAddress")
        End Set
    End Property

    Public Property DefaultStateAgency() As StateAgencyVM
        Get
            Return m_DefaultStateAgency
        End Get
        Set(value As StateAgencyVM)
            ' Replacing the wrapper does not update DefaultStateAgencyID on the model.
            m_DefaultStateAgency = value
            RaisePropertyChanged("DefaultStateAgency")
        End Set
    End Property

    Public Property DefaultLocalAgency() As LocalAgencyVM
        Get
            Return m_DefaultLocalAgency
        End Get
        Set(value As LocalAgencyVM)
            m_DefaultLocalAgency = value
            RaisePropertyChanged("DefaultLocalAgency")
        End Set
    End Property

    Public Property DefaultClinic() As ClinicVM
        Get
            Return m_DefaultClinic
        End Get
        Set(value As ClinicVM)
            ' Replacing the wrapper does not update DefaultClinicID on the model.
            m_DefaultClinic = value
            RaisePropertyChanged("DefaultClinic")
        End Set
    End Property

    Public Property WICTasks As Clinic.ViewModel.ReferanceItems.WICTask
        Get
            Return m_WICTask
        End Get
        Set(value As Clinic.ViewModel.ReferanceItems.WICTask)
            m_WICTask = value
            ' The notification uses the plural property name, not the singular name of the field.
            RaisePropertyChanged("WICTasks")
        End Set

    End Property

#End Region

End Class
