' Lets the user move states between an available list and an authorized list inside a popup. The
' constructor loads every address state sorted by name. It puts those whose IDs appear in the
' given VendorOperationToState entries into SelectedStates and the rest into States, leaving out
' CurrentStateID. Changes to SelectedStates mark the page dirty. OK closes the popup and hands the
' selected collection to OKButtonPressed subscribers. Cancel asks for confirmation only while the
' page is dirty and not read-only.
Imports Tormevo.Model

Public Class AuthorizedStates
    Inherits ViewModelBase

#Region "Variables"
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Both lists hold Model.Lookup.State objects, typed as Object for binding.
    ''' </summary>
    Private m_States As New ObjectModel.ObservableCollection(Of Object)
    Private m_SelectedStates As New ObjectModel.ObservableCollection(Of Object)
    Private m_IsVendorEnabled As Boolean


#End Region


#Region " Public Properties "


    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property States As System.Collections.ObjectModel.ObservableCollection(Of Object)
        Get
            Return m_States
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of Object))
            m_States = value
            RaisePropertyChanged("States")
        End Set
    End Property

    ''' <summary>
    ''' The dirty handler is attached in the constructor to the collection present at that time, so
    ''' a collection assigned through this setter does not carry it.
    ''' </summary>
    Public Property SelectedStates As System.Collections.ObjectModel.ObservableCollection(Of Object)
        Get
            Return m_SelectedStates
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of Object))
            m_SelectedStates = value
            RaisePropertyChanged("SelectedStates")
        End Set
    End Property

    Public Property IsVendorEnabled As Boolean
        Get
            Return m_IsVendorEnabled
        End Get
        Set(value As Boolean)
            m_IsVendorEnabled = value
            RaisePropertyChanged("IsVendorEnabled")
        End Set
    End Property


#End Region


#Region "Events"

    ''' <summary>
    ''' Event fired when the OK button is pressed
    ''' </summary>
    Public Event OKButtonPressed(ByVal SelectedStates As ObjectModel.ObservableCollection(Of Object))

    Public Event CancelButtonPressed()

#End Region


#Region "Constructors"


    Public Sub New(_AuthorizedStates As List(Of VendorOperationToState), IsVendorEnabledParam As Boolean, CurrentStateID As Integer)

        Me.IsVendorEnabled = IsVendorEnabledParam
        Dim AllStates = (From _Item In Configuration.Current.AddressStates Select _Item).ToList
        ' Sorts ascending by Name using Visual Basic string comparison, and equal names keep no
        ' guaranteed order.
        AllStates.Sort(Function(x As Model.Lookup.State, y As Model.Lookup.State)

                           If x.Name = y.Name Then
                               Return 0
                           ElseIf x.Name < y.Name Then
                               Return -1
                           Else
                               Return 1
                           End If

                       End Function)
        Dim Selected_AddedAlready As Boolean = False
        For Each state In AllStates
            Selected_AddedAlready = False
            ' Stops at the first match, so a state listed more than once among the authorized
            ' entries is added only once.
            For Each State_Selected In _AuthorizedStates
                If state.ID = State_Selected.StateID Then
                    SelectedStates.Add(state)
                    Selected_AddedAlready = True
                    Exit For
                End If

            Next
            ' The current state is left out of the available list only when it is not already
            ' authorized. For example, with CurrentStateID 5 unauthorized, state 5 appears in
            ' neither list, but if authorized it still shows as selected.
            If Selected_AddedAlready = False AndAlso state.ID <> CurrentStateID Then
                States.Add(state)
            End If


        Next

        ' Attached after loading, so only the user's moves between the two lists mark the page
        ' dirty.
        AddHandler m_SelectedStates.CollectionChanged, AddressOf OnSelectedStatesChanged

    End Sub

    Private Sub OnSelectedStatesChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        PageIsDirty = True
    End Sub

#End Region

#Region "Commands"


    Public ReadOnly Property BPOkCommand As System.Windows.Input.ICommand
        Get

            ' OK is disabled while the page is read-only.
            Return New RelayCommand(AddressOf OnOK, Function() PageIsReadOnly = False)

        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Private Sub OnOK(NavigateTo As Object)
        PageIsDirty = False
        ShowPopup = False
        ' The event passes the live SelectedStates collection, so subscribers see the user's final
        ' selection.
        RaiseEvent OKButtonPressed(SelectedStates)

    End Sub
    Private Sub OnCancel(NavigateTo As Object)

        ' If the page is dirty and it is not in read only mode
        ' Show a dialog to ask the user if they want to save.
        ' If the page is not dirty or it is in read only mode, there is no need to ask the user if they want to save
        ' because nothing can be saved anyway.
        If PageIsDirty AndAlso PageIsReadOnly = False Then

            ' Yes routes to OnOK, No closes without raising OKButtonPressed, and Cancel leaves the
            ' popup open.
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel,
                           MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ' Handle the users answer to the cancel request popup
    Private Sub OnCancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' No resets the dirty flag and hides the popup, but the moves already made stay in the two
        ' collections.
        If e.Result = MessageBoxResult.No Then
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnOK(Nothing)
        End If
    End Sub


#End Region


End Class
