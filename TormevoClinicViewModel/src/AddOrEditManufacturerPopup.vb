''' <summary>
''' Popup that adds or edits a manufacturer on the manufacturer maintenance screen.
''' </summary>
Public Class AddOrEditManufacturerPopup
    Inherits ViewModelBase

    Private m_Parent As CreateAndMaintainManufacturer

    Public Sub New(IsNew As Boolean, Parent As CreateAndMaintainManufacturer)
        m_IsNew = IsNew
        m_Parent = Parent
    End Sub

    Private m_IsNew As Boolean
    Public ReadOnly Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
    End Property

    Private m_CreatedBy As String
    ''' <summary>Who the manufacturer is stamped as created by (ProductTypeBoolValue User or System).</summary>
    Public Property CreatedBy As String
        Get
            Return m_CreatedBy
        End Get
        Set(value As String)
            m_CreatedBy = value
            RaisePropertyChanged("CreatedBy")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
