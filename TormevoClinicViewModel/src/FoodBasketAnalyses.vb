' Lists the current vendor's food basket analyses and sends its commands to other pages through
' VendorShell. The constructor takes VendorShell.CurrentVendor first, because PopulateRows reads
' its ID. InitializeProperties then fills Rows and picks the row with the highest ID as
' CurrentRow. InitializeAuditDetails has to run after that, since it builds AuditDetails from
' CurrentRow. Edit opens the selected row by its ID, New opens the same analysis page with no ID,
' and Cancel goes back to the folder view.
Imports Tormevo.Model

Public Class FoodBasketAnalyses
    Inherits ViewModelBase

    ''' <summary>
    ''' The constructor replaces this new Vendor with VendorShell.CurrentVendor before any rows are
    ''' loaded, so only that vendor's ID is ever queried.
    ''' </summary>
    Private m_VendorModel As Model.Vendor = New Model.Vendor()
    Private m_Comment As String
    Private m_CurrentRow As Tormevo.Model.FoodBasketAnalyses
    Private m_Rows As Collections.ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasketAnalyses)
    Private m_SelectedRow As Tormevo.Model.FoodBasketAnalyses

    Public Sub New()
        ' Each page is required to assign a context sensitive Help Link
        HelpLink = Help.Price_Survey

        m_VendorModel = VendorShell.CurrentVendor

        ' Tell the view to listen for error changed notifications while it is loading.
        ListenforErrorChanges = True

        InitializeProperties()
        InitializeAuditDetails()
    End Sub

    Public Property AuditDetails As AuditDetails

    Public Property Comment As String
        Get
            Return m_Comment
        End Get
        Set(ByVal Value As String)
            m_Comment = Value
            RaisePropertyChanged("Comment")
        End Set
    End Property

    Public Property CurrentRow As Tormevo.Model.FoodBasketAnalyses
        Get
            Return m_CurrentRow
        End Get
        Set(ByVal Value As Tormevo.Model.FoodBasketAnalyses)
            m_CurrentRow = Value
            ' IsCurrentRowVisible is computed from m_CurrentRow and has no setter of its own, so
            ' it is raised here together with CurrentRow to keep bound visibility in step.
            RaisePropertyChanged("CurrentRow", "IsCurrentRowVisible")
        End Set
    End Property

    Public ReadOnly Property IsCurrentRowVisible As Boolean
        Get
            Return m_CurrentRow IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property NoCurrentAnalysisMessage As String
        Get
            Return "There is not a current Food Basket Analysis."
        End Get
    End Property

    Public Property Rows As Collections.ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasketAnalyses)
        Get
            Return m_Rows
        End Get
        Set(ByVal Value As Collections.ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasketAnalyses))
            m_Rows = Value
            RaisePropertyChanged("Rows")
        End Set
    End Property

    Public Property SelectedRow As Tormevo.Model.FoodBasketAnalyses
        Get
            Return m_SelectedRow
        End Get
        Set(ByVal Value As Tormevo.Model.FoodBasketAnalyses)
            m_SelectedRow = Value
            RaisePropertyChanged("SelectedRow")
        End Set
    End Property

#Region "Commands"
    ''' <summary>
    ''' Each read of a command property builds a new RelayCommand bound to the matching On handler.
    ''' </summary>
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property EditCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit)
        End Get
    End Property

    Public ReadOnly Property NewCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNew)
        End Get
    End Property
#End Region

    Private Sub InitializeProperties()
        PopulateRows()
        ' With rows whose IDs are 3, 9 and 5, descending order puts 9 first, so the analysis with
        ' ID 9 becomes CurrentRow. With no rows, FirstOrDefault gives Nothing and
        ' IsCurrentRowVisible is False.
        Me.CurrentRow = (From _Row In Rows
                         Order By _Row.ID Descending).FirstOrDefault
    End Sub

    Private Sub InitializeAuditDetails()
        ' An empty AuditDetails is kept when there is no current row. Otherwise the audit data
        ' comes from loading the current analysis again by its ID.
        Dim _AuditDetails = New AuditDetails
        If (CurrentRow IsNot Nothing) Then
            _AuditDetails = New AuditDetails(FoodBasketAnalysis.GetFoodBasketAnalysis(CurrentRow.ID))
        End If

        Me.AuditDetails = _AuditDetails
        ' AuditDetails is an auto-property that raises nothing itself, so the change is announced
        ' here explicitly.
        RaisePropertyChanged("AuditDetails")
    End Sub

    Private Sub OnCancel(value As Object)
        VendorShell.RedirectToFolder(Nothing)
    End Sub


    Private Sub OnEdit(value As Object)
        ' Without a selected row the command does nothing.
        If SelectedRow IsNot Nothing Then
            VendorShell.RedirectToFoodBasketAnalysis(SelectedRow.ID)
        End If
    End Sub

    Private Sub OnNew(value As Object)
        ' Unlike OnEdit, this passes Nothing in place of an ID to the same redirect.
        VendorShell.RedirectToFoodBasketAnalysis(Nothing)
    End Sub

    Private Sub PopulateRows()
        Dim _Source As List(Of Tormevo.Model.FoodBasketAnalyses) = FoodBasketAnalysis.GetFoodBasketAnalyses(m_VendorModel.ID)
        ' A fresh collection is assigned before it is filled, so the Rows setter notifies once and
        ' the Adds that follow reach the view through the collection's own change events.
        Me.Rows = New Collections.ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasketAnalyses)
        For Each _Row In _Source
            Me.Rows.Add(_Row)
        Next
    End Sub

    ''' <summary>
    ''' Both CanCancel and CanNew always return True.
    ''' </summary>
    Public Function CanCancel() As Boolean
        Return True
    End Function

    Public Function CanNew() As Boolean
        Return True
    End Function
End Class
