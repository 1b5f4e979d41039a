''' <summary>
''' Popup that searches the products a rebate contract can cover; OnAddClicked hands over the
''' product chosen.
''' </summary>
Public Class ProductSearchForRebateContract
    Inherits ViewModelBase

    Public Event OnAddClicked(ByVal productdetails As ProductDetailsVM)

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
