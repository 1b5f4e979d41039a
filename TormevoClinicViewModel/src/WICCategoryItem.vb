' Holds a named, numbered category with a checked flag, and notifies bindings and listeners
' whenever the flag is assigned.
Imports Tormevo.Framework.ViewModels
Public Class WICCategoryItem : Inherits ViewModelBase
    Dim m_Name As String
    Dim m_Id As Integer
    Dim m_IsChecked As Boolean

    Public Event IsCheckedChanged()

    ''' <summary>
    ''' Sets the fields directly, so the initial checked state raises neither notification.
    ''' </summary>
    Public Sub New(ByVal _Name As String, ByVal _Id As Integer, ByVal _IsChecked As Boolean)
        m_Name = _Name
        m_Id = _Id
        m_IsChecked = _IsChecked
    End Sub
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
            ' Both notifications fire on every assignment, even one that leaves the value
            ' unchanged: first the property change, then IsCheckedChanged.
            m_IsChecked = value
            RaisePropertyChanged("Checked")
            RaiseEvent IsCheckedChanged()
        End Set
    End Property
End Class
