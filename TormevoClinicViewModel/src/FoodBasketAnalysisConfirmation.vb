' View model for a food basket analysis confirmation popup, exposing two bindable flags, for
' notifying the vendor and for showing the popup. Each setter raises a change notification for
' bound views, and a Close button event is declared.
Imports Tormevo.Framework.ViewModel

Public Class FoodBasketAnalysisConfirmation
    Inherits ViewModelBase

    ''' <summary>
    ''' Occurs when Close button is clicked
    ''' </summary>
    Public Event CloseButtonPressed()

    Private m_NotifyVendor As Boolean
    Private m_ShowPopup As Boolean


    Public Property NotifyVendor() As Boolean
        Get
            Return m_NotifyVendor
        End Get
        Set(value As Boolean)
            m_NotifyVendor = value
            ' Raised on every assignment, even when the value is unchanged.
            RaisePropertyChanged("NotifyVendor")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

  
End Class
