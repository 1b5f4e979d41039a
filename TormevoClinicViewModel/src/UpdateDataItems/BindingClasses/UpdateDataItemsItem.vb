' Wraps an AppPermission as one selectable entry in the update-data list. AppPermissionCode2
' carries the permission code that the screen later passes to GetCommandByEnum to choose the
' command to run.
Imports Tormevo.Model

Namespace UpdateDataItems.BindingClasses

    Public Class UpdateDataItemsItem
        Inherits ViewModelBase

        ''' <summary>
        ''' The constructor always replaces this default instance with the supplied permission.
        ''' </summary>
        Private m_AppPermission As New AppPermission

        Public Property ID() As Integer
            Get
                Return m_AppPermission.ID
            End Get
            Set(ByVal value As Integer)
                m_AppPermission.ID = value
                RaisePropertyChanged("ID")
            End Set
        End Property

        Public Property AppPermissionCode2() As Integer
            Get
                Return m_AppPermission.AppPermissionCode
            End Get
            Set(ByVal value As Integer)
                m_AppPermission.AppPermissionCode = value
                ' Both property names are raised, so bindings to either AppPermissionCode or
                ' AppPermissionCode2 refresh when the code changes.
                RaisePropertyChanged("AppPermissionCode")
                RaisePropertyChanged("AppPermissionCode2")
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_AppPermission.Description
            End Get
            Set(ByVal value As String)
                m_AppPermission.Description = value
                RaisePropertyChanged("Description")
            End Set
        End Property

        Public Sub New(ByVal _AppPermission As AppPermission)
            m_AppPermission = _AppPermission
        End Sub

    End Class

End Namespace
