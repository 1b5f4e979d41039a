''' <summary>
''' Wraps a Lookup.VendorStoreType as a checkable item. Name and StoreTypeID read straight from the
''' wrapped lookup on every access. IsChecked is selection state held only here, and each set raises
''' a change notification for "IsChecked", even when the value is unchanged.
''' </summary>
Public Class VendorStoreTypeVM
    Inherits ViewModelBase

    Private m_IsChecked As Boolean
    Private m_VendorStoreType As Lookup.VendorStoreType


    Public Sub New(ByVal VendorStoreType As Lookup.VendorStoreType)
        m_VendorStoreType = VendorStoreType
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_VendorStoreType.Name
        End Get

    End Property

    Public ReadOnly Property StoreTypeID() As Integer
        Get
            Return m_VendorStoreType.ID
        End Get
    End Property
    Public Property IsChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            m_IsChecked = value
            RaisePropertyChanged("IsChecked")
        End Set
    End Property
End Class
