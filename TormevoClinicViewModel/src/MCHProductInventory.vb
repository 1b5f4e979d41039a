Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Lists every MCH product inventory record, loaded once when the view model is built, and offers a
''' cancel command that navigates back.
''' </summary>
Public Class MCHProductInventory
    Inherits ViewModelBase

#Region " Properties "

    Private m_MCHProducts As List(Of Tormevo.Model.MCHProductInventory)
    Public Property MCHProducts As List(Of Tormevo.Model.MCHProductInventory)
        Get
            Return m_MCHProducts
        End Get
        Set(ByVal value As List(Of Tormevo.Model.MCHProductInventory))
            m_MCHProducts = value
            ' The notification is raised on every assignment, even of the same list, so bound
            ' views rebind whenever this setter runs.
            Me.RaisePropertyChanged("MCHProducts")
        End Set
    End Property

    Private m_SelectedMCHProduct As Tormevo.Model.MCHProductInventory
    Public Property SelectedMCHProduct As Tormevo.Model.MCHProductInventory
        Get
            Return m_SelectedMCHProduct
        End Get
        Set(ByVal value As Tormevo.Model.MCHProductInventory)
            m_SelectedMCHProduct = value
            ' Stores the row chosen in the view; the setter raises notification but starts no
            ' other action.
            Me.RaisePropertyChanged("SelectedMCHProduct")
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property PrintCommand As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand, so a binding that reads this property twice
            ' gets two distinct command objects.
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Construction loads the data synchronously through Initialize, so creating this view model
    ''' calls GetAllMCHProductInventory before the constructor returns.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

#End Region

#Region " Methods "

    Private Sub Initialize()
        HelpLink = Help.MCH_Product_Inventory
        ' Loaded once at construction. List(Of T) does not notify, so items added later stay
        ' hidden until MCHProducts is reassigned.
        Me.MCHProducts = Tormevo.Model.MCHProductInventory.GetAllMCHProductInventory()
    End Sub

    Private Sub OnPrint(ByVal Param As Object)

    End Sub

    Private Sub OnCancel(ByVal Obj As Object)
        ' Nothing on this screen is edited, so cancel navigates back at once with no payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

End Class
