''' <summary>
''' Popup that searches the products a rebate contract can cover; OnAddClicked hands over the
''' product chosen.
''' </summary>
Public Class ProductSearchForRebateContract
    Inherits ViewModelBase

    Public Event OnAddClicked(ByVal productdetails As ProductDetailsVM)

    ''' <summary>A search for products of a rebate contract running from StartDate to EndDate.</summary>
    Public Sub New(ByVal StartDate As Date, ByVal EndDate As Date)
        Me.StartDate = StartDate
        Me.EndDate = EndDate
    End Sub

    ''' <summary>First day of the rebate contract the products are searched for.</summary>
    Public Property StartDate As Date
    ''' <summary>Last day of the rebate contract the products are searched for.</summary>
    Public Property EndDate As Date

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
