' Holds one appointment type's name, id, checked state and system-defined flag for binding, and
' reports changes to the checked state through both a custom event and a property-change
' notification.
Imports System
Imports Tormevo.Clinic.Model
Imports DataSync.Framework
Imports System.Windows
Imports System.Data.Entity

Public Class AppointmentTypes
    Inherits ViewModelBase
    Private m_Name As String
    Private m_Id As Integer
    Private m_IsChecked As Boolean
    Private m_IsSystemDefined As Boolean

    Public Event IsAppointmentTypeCheckedChanged()
    ''' <summary>
    ''' Name and Id setters raise no change notification, so bound views won't refresh if these
    ''' change after binding.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            m_Id = value
        End Set
    End Property
    Public Property Checked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            m_IsChecked = value
            ' Raised on every assignment, even an unchanged value, and after the field is stored,
            ' so handlers read the new state.
            RaiseEvent IsAppointmentTypeCheckedChanged()
            RaisePropertyChanged("Checked")
        End Set
    End Property

    Public ReadOnly Property IsSystemDefined() As Boolean
        Get
            Return m_IsSystemDefined
        End Get
    End Property

    ''' <summary>
    ''' Fields are set directly, so the initial checked state raises no event; IsSystemDefined can
    ''' only be set here.
    ''' </summary>
    Public Sub New(ByVal _Name As String, ByVal _Id As Integer, ByVal _IsChecked As Boolean, ByVal SystemDefined As Boolean)
        m_Name = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
        m_IsSystemDefined = SystemDefined
    End Sub
End Class
