' Holds a record's creation and last-change audit values as a bindable view-model, copied from
' either a model AuditDetails or any ModelBase. Both copying constructors write the backing fields
' directly, so construction raises no change notifications and never runs the user-name lookup.
' After construction, the date and user-name setters raise PropertyChanged. The ID setters instead
' fill the matching user name from AppUser.GetUser, but only when the ID is nonzero and no name is
' set yet.
Option Strict On

Imports Tormevo.Framework.DataSync
Imports Tormevo.Model
Imports Tormevo.Common

Public Class AuditDetails
    Inherits ViewModelBase

    ''' <summary>
    ''' Leaves every field at its default: dates at Date.MinValue, IDs at 0 and user names Nothing.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' This overload has no Nothing check, so passing Nothing throws NullReferenceException on the
    ''' first property read.
    ''' </summary>
    Public Sub New(AuditInfo As Tormevo.Model.AuditDetails)
        m_CreatedDate = AuditInfo.CreatedDate
        m_LastModifiedDate = AuditInfo.LastModifiedDate
        m_CreatedByAppUserID = AuditInfo.CreatedByAppUserID
        m_LastModifiedByAppUserID = AuditInfo.LastModifiedByAppUserID
        m_CreatedByUser = AuditInfo.CreatedByUser
        m_LastModifiedByUser = AuditInfo.LastModifiedByUser
    End Sub
    ''' <summary>
    ''' Passing Nothing gives the same empty state as the parameterless constructor; ModelBase's
    ''' CreatedBy and LastModifiedBy map to the ByUser fields.
    ''' </summary>
    Public Sub New(AuditInfo As Tormevo.Model.ModelBase)
        If AuditInfo IsNot Nothing Then
            m_CreatedDate = AuditInfo.CreatedDate
            m_LastModifiedDate = AuditInfo.LastModifiedDate
            m_CreatedByAppUserID = AuditInfo.CreatedByAppUserID
            m_LastModifiedByAppUserID = AuditInfo.LastModifiedByAppUserID
            m_CreatedByUser = AuditInfo.CreatedBy
            m_LastModifiedByUser = AuditInfo.LastModifiedBy
        End If

    End Sub

    Private m_CreatedByAppUserID As Integer
    Private m_LastModifiedByAppUserID As Integer
    Private m_CreatedDate As Date
    Private m_LastModifiedDate As Date
    Private m_CreatedByUser As String
    Private m_LastModifiedByUser As String

    Public Property CreatedDate() As Date
        Get
            Return m_CreatedDate
        End Get
        Set(ByVal value As Date)
            m_CreatedDate = value
            RaisePropertyChanged("CreatedDate")
        End Set
    End Property
    Public Property LastModifiedDate() As Date
        Get
            Return m_LastModifiedDate
        End Get
        Set(ByVal value As Date)
            m_LastModifiedDate = value
            RaisePropertyChanged("LastModifiedDate")
        End Set
    End Property
    Public Property CreatedByAppUserID() As Integer
        Get
            Return m_CreatedByAppUserID
        End Get
        Set(ByVal value As Integer)
            m_CreatedByAppUserID = value
            ' An ID of 0 means no lookup, and an existing name is kept even if it came from
            ' another ID. The name goes through its property, so its PropertyChanged fires, but
            ' none is raised for the ID itself.
            If value <> 0 AndAlso String.IsNullOrEmpty(CreatedByUser) Then
                CreatedByUser = AppUser.GetUser(m_CreatedByAppUserID).UserName
            End If
        End Set
    End Property

    Public Property LastModifiedByAppUserID() As Integer
        Get
            Return m_LastModifiedByAppUserID
        End Get
        Set(ByVal value As Integer)
            m_LastModifiedByAppUserID = value
            ' Same rule as CreatedByAppUserID: the lookup runs only for a nonzero ID while the
            ' name is still empty.
            If value <> 0 AndAlso String.IsNullOrEmpty(LastModifiedByUser) Then
                LastModifiedByUser = AppUser.GetUser(m_LastModifiedByAppUserID).UserName
            End If
        End Set
    End Property
   
    Public Property LastModifiedByUser() As String
        Get
            Return m_LastModifiedByUser
        End Get
        Set(ByVal value As String)
            m_LastModifiedByUser = value
            RaisePropertyChanged("LastModifiedByUser")
        End Set
    End Property
    Public Property CreatedByUser() As String
        Get
            Return m_CreatedByUser
        End Get
        Set(ByVal value As String)
            m_CreatedByUser = value
            RaisePropertyChanged("CreatedByUser")
        End Set
    End Property
End Class
