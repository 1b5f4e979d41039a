' Wraps a model StaffEventToRole for a checklist row, exposing its ID and the model itself while
' holding the checked state, display name and app role ID in its own fields. The parameterless
' constructor starts from a new empty model, and the other constructor replaces it with the given
' one.
Imports Tormevo.Model
Public Class StaffEventToRole

    Inherits ViewModelBase

#Region " Member Variables"
    Private m_StaffEventToRole As New Tormevo.Model.StaffEventToRole
    Private m_IsChecked As Boolean
    Private m_Name As String
    Private m_AppRoleID As Nullable(Of Integer)


#End Region

#Region " Constructor(s)"
    Public Sub New()
    End Sub

    Public Sub New(ByVal StaffEventToRoleModel As Tormevo.Model.StaffEventToRole)
        m_StaffEventToRole = StaffEventToRoleModel
    End Sub
#End Region


#Region " Properties"
    Public ReadOnly Property ID() As Integer
        Get
            Return m_StaffEventToRole.ID
        End Get
    End Property

    Public ReadOnly Property Model() As Tormevo.Model.StaffEventToRole
        Get
            Return m_StaffEventToRole
        End Get
    End Property

    Public Property IsChecked() As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(ByVal value As Boolean)
            m_IsChecked = value
            ' Any assignment marks the page dirty, even when the value is unchanged.
            PageIsDirty = True
            RaisePropertyChanged(NameOf(IsChecked))
        End Set
    End Property

    ''' <summary>
    ''' Name and AppRoleID live only on this view model and are not written to the wrapped model.
    ''' </summary>
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged(NameOf(Name))
        End Set
    End Property

    Public Property AppRoleID As Nullable(Of Integer)
        Get
            Return m_AppRoleID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            m_AppRoleID = value
            RaisePropertyChanged(NameOf(AppRoleID))
        End Set
    End Property
#End Region

End Class
