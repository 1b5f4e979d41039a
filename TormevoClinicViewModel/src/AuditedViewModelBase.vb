' Generic base view model that wraps a model of type T and exposes its ID and audit fields
' (creator, creation time, last modifier, last modification time) as bindable properties. Base is
' the single source: each wrapper reads and writes through it, and the first read creates and
' stamps a new model if none was supplied. The display-name strings and the AuditDetails snapshot
' are cached in fields. Each setter clears the caches that depend on the changed value and raises
' change notifications for every affected property name.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting
Imports System.Resources
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.Windows

''' <summary>
''' the base level for a view model that is based on a particular model.
''' </summary>
Public Class AuditedViewModelBase(Of T As Model.ModelBase)
    Inherits ViewModelBase
    ''' <summary>
    ''' Wrapped model; stays Nothing until supplied by the constructor or setter, or created on the
    ''' first read of Base.
    ''' </summary>
    Private m_Base As T
    ''' <summary>
    ''' Cached display name; Nothing means "not read yet", which is why the getter coalesces to
    ''' String.Empty instead of storing Nothing.
    ''' </summary>
    Private m_CreatedBy As String
    Private m_LastModifiedBy As String
    ''' <summary>
    ''' Snapshot built on first read of AuditDetailsVM; any setter that changes an audit field sets
    ''' it back to Nothing so the next read rebuilds it.
    ''' </summary>
    Private m_AuditDetailsVM As AuditDetails

#Region "Constructor"
    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    Public Sub New()
        ' Leaves m_Base as Nothing, so a fresh stamped model is created on the first read of Base.
        MyBase.new()
    End Sub
    ''' <summary>
    ''' For derived classes that pass in a base
    ''' </summary>
    ''' <param name="baseModel"></param>
    ''' <remarks></remarks>
    Public Sub New(baseModel As T)

        ' The supplied model is kept as is, with no audit stamping; passing Nothing falls back to
        ' lazy creation.
        m_Base = baseModel

    End Sub
#End Region

#Region "Base"
    Public Property Base As T
        Get
            If m_Base Is Nothing Then
                ' Lazy creation needs T to have a public parameterless constructor and
                ' AppUser.LoggedInUser to be set, or the next line fails.
                m_Base = Activator.CreateInstance(Of T)()
                m_Base.CreatedDate = TormevoDateTime.Now
                m_Base.CreatedByAppUserID = AppUser.LoggedInUser.ID
                ' The last-modified values copy the created values, so a new record reports the
                ' same creator and time for both.
                m_Base.LastModifiedDate = m_Base.CreatedDate
                m_Base.LastModifiedByAppUserID = m_Base.CreatedByAppUserID
            End If
            Return m_Base
        End Get

        Protected Set(ByVal Value As T)
            ' Compares references, so assigning a different instance with equal content still
            ' clears the caches and notifies.
            If m_Base Is Value Then
                Return
            End If
            m_Base = Value
            ' Clearing the cached names and snapshot makes their getters read from the new model
            ' instead of showing the old one's values.
            m_CreatedBy = Nothing
            m_LastModifiedBy = Nothing
            m_AuditDetailsVM = Nothing
            ProcessPropertyChanged(False, "Base", "CreatedBy", "CreatedByAppUserID", "CreatedDate", "LastModifiedBy", "LastModifiedByAppUserID", "LastModifiedDate", "AuditDetailsVM")
        End Set
    End Property
#End Region

#Region "Wrapped Base properties"

    ''' <summary>
    ''' Base ID field (unique integer identifier)
    ''' </summary>
    Public Property ID As Integer
        Get
            Return Base.ID
        End Get

        Set(ByVal Value As Integer)
            ' Object.Equals compares the boxed values, so setting the current ID again returns
            ' without raising a notification.
            If Object.Equals(Base.ID, Value) Then
                Return
            End If
            Base.ID = Value
            ProcessPropertyChanged(False, "ID")
        End Set
    End Property

    ''' <summary>
    ''' Audit Details
    ''' </summary>
    Public ReadOnly Property CreatedBy As String
        Get
            If m_CreatedBy Is Nothing Then
                ' After this line the field is never Nothing, so Base.CreatedBy is read only once
                ' until a setter or a new Base clears the cache; for example, a model with
                ' CreatedBy Nothing caches "".
                m_CreatedBy = If(Base.CreatedBy, String.Empty)
            End If
            Return m_CreatedBy
        End Get
    End Property
    Public Property CreatedByAppUserID As Integer
        Get
            Return Base.CreatedByAppUserID
        End Get
        Set(ByVal value As Integer)
            If Object.Equals(Base.CreatedByAppUserID, value) Then
                Return
            End If
            Base.CreatedByAppUserID = value
            ' Changing the ID does not change the cached name by itself; clearing it makes the
            ' next read take whatever Base.CreatedBy returns then.
            m_CreatedBy = Nothing
            m_AuditDetailsVM = Nothing
            ProcessPropertyChanged(False, "CreatedByAppUserID", "CreatedBy", "AuditDetailsVM")
        End Set
    End Property
    ''' <summary>
    ''' The date and time this record was created
    ''' </summary>
    ''' <value>Date and Time field</value>
    Public Property CreatedDate As Date
        Get
            Return Base.CreatedDate
        End Get
        Set(ByVal Value As Date)
            If Object.Equals(Base.CreatedDate, Value) Then
                Return
            End If
            Base.CreatedDate = Value
            ' A date change does not affect the name caches, so only the snapshot is cleared here.
            m_AuditDetailsVM = Nothing
            ProcessPropertyChanged(False, "CreatedDate", "AuditDetailsVM")
        End Set
    End Property
    ''' <summary>
    ''' Who modified this record
    ''' </summary>
    ''' <value>Text</value>
    Public ReadOnly Property LastModifiedBy As String
        Get
            If m_LastModifiedBy Is Nothing Then
                m_LastModifiedBy = If(Base.LastModifiedBy, String.Empty)
            End If
            Return m_LastModifiedBy
        End Get
    End Property
    Public Property LastModifiedByAppUserID As Integer
        Get
            Return Base.LastModifiedByAppUserID
        End Get
        Set(ByVal value As Integer)
            If Object.Equals(Base.LastModifiedByAppUserID, value) Then
                Return
            End If
            Base.LastModifiedByAppUserID = value
            m_LastModifiedBy = Nothing
            m_AuditDetailsVM = Nothing
            ProcessPropertyChanged(False, "LastModifiedByAppUserID", "LastModifiedBy", "AuditDetailsVM")
        End Set
    End Property
    ''' <summary>
    ''' the date and time the record was last modified
    ''' </summary>
    ''' <value>Date and time field</value>
    Public Property LastModifiedDate As Date
        Get
            Return Base.LastModifiedDate
        End Get
        Set(ByVal Value As Date)
            If Object.Equals(Base.LastModifiedDate, Value) Then
                Return
            End If
            Base.LastModifiedDate = Value
            m_AuditDetailsVM = Nothing
            ProcessPropertyChanged(False, "LastModifiedDate", "AuditDetailsVM")
        End Set
    End Property
    ''' <summary>
    ''' A typed versio of all of the audit details, for the UI.
    ''' </summary>
    ''' <value>m_AuditDetailsVM</value>
    ''' <returns>AuditDetails</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AuditDetailsVM() As AuditDetails
        Get
            If m_AuditDetailsVM Is Nothing Then
                ' The snapshot is filled through the wrapper properties, so it also fills the name
                ' caches; changes made directly on the model are not reflected until a setter or a
                ' new Base clears the cache.
                m_AuditDetailsVM = New AuditDetails()
                m_AuditDetailsVM.CreatedDate = CreatedDate
                m_AuditDetailsVM.CreatedByUser = CreatedBy
                m_AuditDetailsVM.CreatedByAppUserID = CreatedByAppUserID
                m_AuditDetailsVM.LastModifiedDate = LastModifiedDate
                m_AuditDetailsVM.LastModifiedByUser = LastModifiedBy
                m_AuditDetailsVM.LastModifiedByAppUserID = LastModifiedByAppUserID
            End If
            Return m_AuditDetailsVM
        End Get
    End Property
#End Region

End Class
