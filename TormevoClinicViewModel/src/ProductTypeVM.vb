' Wraps a ProductType's ID, name and serialized flag for binding. It adds a Selected flag, which
' is not part of the model and raises ProductTypeSelectionChanged whenever it is set.
Imports System.ComponentModel
Imports Tormevo.Framework.Enumerations
Imports Tormevo.Model
Public Class ProductTypeVM
    Inherits ViewModelBase

#Region "Data members"
    Private m_ID As Integer
    Private m_Name As String
    Private m_Selected As Boolean
    Private m_IsSerialized As Boolean
#End Region

#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies straight into the fields, so no PropertyChanged is raised and Selected starts False.
    ''' </summary>
    Public Sub New(ProductType As ProductType)
        Me.m_ID = ProductType.ID
        Me.m_Name = ProductType.Name
        Me.m_IsSerialized = ProductType.IsSerialized
    End Sub

#End Region


    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property
    ''' <summary>
    ''' The Name of the item category
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property
    Public Property Selected As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal value As Boolean)
            ' The event below fires on every set, so assigning the same value still notifies
            ' listeners.
            m_Selected = value
            RaisePropertyChanged("Selected")
            'We need to know when the selection changes - and it happens here.
            RaiseEvent ProductTypeSelectionChanged()
        End Set
    End Property
    Public Property IsSerialized As Boolean
        Get
            Return m_IsSerialized
        End Get
        Set(ByVal value As Boolean)
            m_IsSerialized = value
            RaisePropertyChanged("IsSerialized")
        End Set
    End Property

    ''' <summary>
    ''' Raised only by the Selected setter, after its PropertyChanged notification.
    ''' </summary>
    Public Event ProductTypeSelectionChanged()

End Class
