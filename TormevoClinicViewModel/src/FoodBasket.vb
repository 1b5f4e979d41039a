' Lists food baskets, lets the user switch between all baskets and only those in effect today, and
' opens a detail popup to add or edit one. The constructor calls Initialize, which starts a
' background load. That load fills AllFoodBaskets and then builds FoodBasketCollection, the list
' the view binds to, from it. Add and edit both go through OpenUpFoodBasket, which wires the
' popup's save and cancel events; a save reloads the whole list. Removal first checks whether the
' basket is in use, then asks for confirmation, and deletes only in the message box callback.
Imports Tormevo.Model
Public Class FoodBasket

    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Declarations"
    Private m_ShowPopup As Boolean
    Private m_FoodBaskets As New Framework.ThreadSafeObservableCollection(Of FoodBasketVM)
    Private m_SelectedFoodBasket As FoodBasketVM
    Private m_FoodBasketDetail As FoodBasketDetail
    ''' <summary>
    ''' Set to True by the add command and False by the edit command, always before the popup is
    ''' opened.
    ''' </summary>
    Private m_IsNew As Boolean

#End Region

#Region "Properties"
    Public ReadOnly Property IsNew As Boolean
        Get
            Return m_IsNew
        End Get
    End Property
#End Region


#Region "Implementation"


#Region "Variables"

    Private m_FoodBasketModel As Tormevo.Model.FoodBasket
    Private m_FoodBasketCollection As ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasket)

    ''' <summary>
    ''' Full result of the last load. FoodBasketCollection is rebuilt from it by SetActiveSelection,
    ''' so a removal has to be applied to both lists.
    ''' </summary>
    Private m_AllFoodBasket As List(Of Tormevo.Model.FoodBasket)
    Private m_SelectedFoodBakset As Tormevo.Model.FoodBasket

    ''' <summary>
    ''' The ShowAll setter keeps these two flags as opposites of each other.
    ''' </summary>
    Private m_ShowAll As Boolean
    Private m_ShowActiveOnly As Boolean

#End Region

#Region "Properties"

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
        End Set
    End Property


    Public Property FoodBasketCollection() As ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasket)
        Get
            Return m_FoodBasketCollection
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of Tormevo.Model.FoodBasket))
            m_FoodBasketCollection = value
            Me.RaisePropertyChanged("FoodBasketCollection")
        End Set
    End Property

    Public Property AllFoodBaskets() As List(Of Tormevo.Model.FoodBasket)
        Get
            Return m_AllFoodBasket
        End Get
        Set(ByVal value As List(Of Tormevo.Model.FoodBasket))
            m_AllFoodBasket = value
        End Set
    End Property

    Public Property SelectedFoodBasket() As Tormevo.Model.FoodBasket
        Get
            Return m_SelectedFoodBakset
        End Get
        Set(ByVal value As Tormevo.Model.FoodBasket)
            m_SelectedFoodBakset = value
            Me.RaisePropertyChanged("SelectedFoodBasket")
        End Set
    End Property
    Public Property FoodBasketDetail() As FoodBasketDetail
        Get
            Return m_FoodBasketDetail
        End Get
        Set(ByVal value As FoodBasketDetail)
            m_FoodBasketDetail = value

        End Set
    End Property

    Public Property ShowAll() As Boolean
        Get
            Return m_ShowAll
        End Get
        Set(ByVal value As Boolean)
            ' The list is rebuilt before the flags change. True copies every loaded basket; False
            ' keeps only baskets in effect today.
            SetActiveSelection(value)
            m_ShowAll = value
            m_ShowActiveOnly = Not value
            Me.RaisePropertyChanged("ShowActiveOnly", "ShowAll")
        End Set
    End Property

    Public Property ShowActiveOnly() As Boolean
        Get
            Return m_ShowActiveOnly
        End Get
        Set(ByVal value As Boolean)
            ' Only stores the flag and notifies; FoodBasketCollection is rebuilt only when ShowAll
            ' is set.
            m_ShowActiveOnly = value
            Me.RaisePropertyChanged("ShowActiveOnly", "ShowAll")
        End Set
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' The page never reports read-only, whatever is assigned. Add, edit and delete are
            ' gated by the CanExecute functions below.
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = False
            Me.RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property


#End Region

#Region "Commands"

#Region "AddFoodBasketCommand"

    Dim m_AddFoodBasketCommand As ICommand
    Public ReadOnly Property AddFoodBasketCommand() As ICommand
        Get

            If m_AddFoodBasketCommand Is Nothing Then

                ' Each command is created on first read and cached, so every binding gets the same
                ' instance.
                m_AddFoodBasketCommand = New RelayCommand(AddressOf OnAddFoodBasket, AddressOf AddFoodBasket_CanExecute)

            End If

            Return m_AddFoodBasketCommand
        End Get

    End Property

#End Region

#Region "RemoveFoodBasketCommand"

    Dim m_RemoveFoodBasketCommand As ICommand
    Public ReadOnly Property RemoveFoodBasketCommand() As ICommand
        Get

            If m_RemoveFoodBasketCommand Is Nothing Then

                m_RemoveFoodBasketCommand = New RelayCommand(AddressOf OnRemoveFoodBasket, AddressOf DeleteFoodBasket_CanExecute)

            End If

            Return m_RemoveFoodBasketCommand
        End Get

    End Property

#End Region

#Region "EditFoodBasketCommand"

    Dim m_EditFoodBasketCommand As ICommand
    Public ReadOnly Property EditFoodBasketCommand() As ICommand
        Get

            If m_EditFoodBasketCommand Is Nothing Then

                m_EditFoodBasketCommand = New RelayCommand(AddressOf OnEditFoodBasket, AddressOf EditFoodBasket_CanExecute)

            End If

            Return m_EditFoodBasketCommand
        End Get

    End Property

#End Region

#Region "DoubleClickFoodBasketCommand"

    Dim m_DoubleClickFoodBasketCommand As ICommand
    Public ReadOnly Property DoubleClickFoodBasketCommand() As ICommand
        Get

            If m_DoubleClickFoodBasketCommand Is Nothing Then

                ' Uses the same handler and permission check as the edit command. The command
                ' parameter is expected to be a model FoodBasket.
                m_DoubleClickFoodBasketCommand = New RelayCommand(AddressOf OnEditFoodBasket, AddressOf EditFoodBasket_CanExecute)

            End If

            Return m_DoubleClickFoodBasketCommand
        End Get

    End Property

#End Region

#Region "BPCancelCommand"

    Dim m_BPCancelCommand As ICommand
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get

            If m_BPCancelCommand Is Nothing Then

                ' Has no CanExecute function, so cancel stays enabled regardless of permissions.
                m_BPCancelCommand = New RelayCommand(AddressOf OnCancel)

            End If

            Return m_BPCancelCommand
        End Get

    End Property

#End Region

#End Region

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
#End Region

#Region "Methods"

    Private Sub Initialize()

        ' Starts in "show all" mode; the threaded load passes ShowAll to SetActiveSelection.
        m_ShowActiveOnly = False
        m_ShowAll = True

        LoadFoodBasketList()
        Me.HelpLink = Help.Define_Food_Baskets

    End Sub
    ''' <summary>
    ''' A basket is kept when it is active, has started, and either has no EndDate or ends today or
    ''' later. For example, with today the 10th, an active basket from the 5th with no EndDate is
    ''' kept. One ending on the 9th is dropped, and so is one starting on the 11th. Assigning
    ''' through the property raises the change, so the view rebinds.
    ''' </summary>
    Private Sub SetActiveSelection(ByRef IsActive As Boolean)
        If IsActive Then
            Me.FoodBasketCollection = New ObjectModel.ObservableCollection(Of Model.FoodBasket)(Me.AllFoodBaskets)
        Else
            Me.FoodBasketCollection = New ObjectModel.ObservableCollection(Of Model.FoodBasket)(
                Me.AllFoodBaskets.Where(Function(_Item) _Item.IsActive = True AndAlso _Item.StartDate <= Date.Today AndAlso (If(_Item.EndDate Is Nothing, True, CType(_Item.EndDate >= Date.Today, Boolean)))))
        End If

    End Sub

    Private Sub LoadFoodBasketList()
        ' This flag is cleared at the end of ThreadedLoadFoodBasketList, once the collection has
        ' been rebuilt.
        Me.IsPageLoading = True

        ' Queues one task that pairs the loader with a state object of Nothing; the loader ignores
        ' its argument.
        Me.StartAsynchronousTasks({New Tuple(Of System.Action(Of Object), Object)(AddressOf ThreadedLoadFoodBasketList, Nothing)})


    End Sub
    Private Sub ThreadedLoadFoodBasketList(ByVal Obj As Object)

        ' Replaces the whole list on every load, so the reload after a popup save picks up new and
        ' edited baskets.
        Me.AllFoodBaskets = Tormevo.Model.FoodBasket.GetAllFoodBaskets().ToList

        ' Reapplies the filter currently chosen through ShowAll.
        SetActiveSelection(Me.ShowAll)

        Me.IsPageLoading = False

    End Sub
    Private Sub OnAddFoodBasket(ByVal NavigateTo As Object)
        m_IsNew = True
        OpenUpFoodBasket(Nothing)
    End Sub
    ''' <summary>
    ''' FoodBasketDetail's setter raises no notification, so the change is raised here for the
    ''' popup binding. The list is then reloaded so the saved basket is shown.
    ''' </summary>
    Private Sub OnSaveFoodBasketDetailPopup()
        Me.FoodBasketDetail.ShowPopup = False
        Me.RaisePropertyChanged("FoodBasketDetail")
        LoadFoodBasketList()
    End Sub
    Private Sub OnCancelFoodBasketDetailPopup()
        Me.FoodBasketDetail.ShowPopup = False
        Me.RaisePropertyChanged("FoodBasketDetail")
    End Sub
    Private Sub OnEditFoodBasket(ByVal NavigateTo As Object)
        m_IsNew = False
        ' When the parameter is not a model FoodBasket, TryCast gives Nothing and the popup opens
        ' with no basket, yet IsNew stays False.
        OpenUpFoodBasket(TryCast(NavigateTo, Tormevo.Model.FoodBasket))
    End Sub
    Private Sub OpenUpFoodBasket(ByRef _FoodBasket As Model.FoodBasket)

        ' A new detail view model is created for every open, and the save and cancel handlers are
        ' attached to that new instance.
        Me.FoodBasketDetail = New FoodBasketDetail(_FoodBasket)
        ' This is the same code that the three CanExecute functions pass to
        ' SecurityManager.IsReadOnly.
        Me.FoodBasketDetail.AppPermissionCode = 20026
        Me.FoodBasketDetail.ShowPopup = True
        AddHandler Me.FoodBasketDetail.SaveButtonPressed, AddressOf OnSaveFoodBasketDetailPopup
        AddHandler Me.FoodBasketDetail.CancelButtonPressed, AddressOf OnCancelFoodBasketDetailPopup
        Me.RaisePropertyChanged()
    End Sub
    Private Sub OnRemoveFoodBasket(ByVal NavigateTo As Object)

        ' Requires a selected basket; does nothing when none is selected.
        If Me.SelectedFoodBasket Is Nothing Then Return
        ' A basket that is in use only gets an OK notice and is never deleted.
        Dim IsFoodBasketUsed As Boolean = Tormevo.Model.FoodBasket.GetIsFoodBasketUsed(Me.SelectedFoodBasket.ID)

        If (IsFoodBasketUsed) Then
            ShowMessageBox(StringTable.VendorFoodBasketManagement.PromptMessages.FoodBasketDeleteDissallowed, "Remove Food Basket", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
            ' Deletion happens only in OnMessageBoxOkcancel. The selected basket is passed as the
            ' message box parameter.
            ShowMessageBox(StringTable.VendorFoodBasketManagement.PromptMessages.FoodBasketDeleteConfirm, "Remove Food Basket", MessageBoxButton.YesNo, MessageBoxImage.Information, Me.SelectedFoodBasket, AddressOf OnMessageBoxOkcancel, False, False)
        End If


    End Sub
    ''' <summary>
    ''' Deletes only when the message box returned a parameter, the user chose Yes, and a basket is
    ''' still selected. It deletes the stored record by ID, then removes that basket from both
    ''' lists, so no reload is needed. The basket acted on is the one selected when the callback
    ''' runs.
    ''' </summary>
    Public Sub OnMessageBoxOkcancel(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.PassedParameter IsNot Nothing Then
            If Param.Result = MessageBoxResult.Yes Then
                If Me.SelectedFoodBasket IsNot Nothing Then
                    Tormevo.Model.FoodBasket.DeleteFoodBasket(Me.SelectedFoodBasket.ID)
                    Me.AllFoodBaskets.Remove(Me.SelectedFoodBasket)
                    Me.FoodBasketCollection.Remove(Me.SelectedFoodBasket)
                End If
            End If
        End If
    End Sub
    'handles Cancel button
    Private Sub OnCancel(ByVal NavigateTo As Object)

        ' Publishes a navigate-back event with no payload.
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub
    ''' <summary>
    ''' Add, edit and delete all depend only on SecurityManager.IsReadOnly(20026, False), so they
    ''' are enabled or disabled together.
    ''' </summary>
    Private Function AddFoodBasket_CanExecute(ByVal sender As Object) As Boolean
        If Not SecurityManager.IsReadOnly(20026, False) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function EditFoodBasket_CanExecute(ByVal sender As Object) As Boolean
        If Not SecurityManager.IsReadOnly(20026, False) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function DeleteFoodBasket_CanExecute(ByVal sender As Object) As Boolean
        If Not SecurityManager.IsReadOnly(20026, False) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region


End Class
