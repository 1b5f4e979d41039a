''' <summary>
''' Popup that confirms generating a rebate invoice in the middle of a month.
''' </summary>
Public Class MidMonthInvoiceConfirmation
    Inherits ViewModelBase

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
