' Turns a list of Alert objects into clickable, dismissable alert entries and tracks which entry
' is selected for a detail view. Initialize skips dismissed alerts and wraps each remaining one in
' an AlertItems, placed alone inside its own AlertUnit. It then wires the item and unit events
' back to this instance. Clicking a unit selects its item, and closing an item clears the
' selection. Dismissing calls Update on the selected alert's family or vendor record, posts a
' status message, then rebuilds every unit and handler through Initialize.
Imports System.Windows.Input

Public Class Alerts
    Inherits ViewModelBase

    ''' <summary>
    ''' Source alerts; Initialize enumerates this list on every rebuild, so it must be assigned
    ''' before Initialize runs.
    ''' </summary>
    Private m_AlertsList As List(Of Alert)
    ''' <summary>
    ''' Typed as Object, but OnAlertItemClicked only ever stores an AlertItems here; OnDismissAlert
    ''' casts it back with DirectCast.
    ''' </summary>
    Private m_SelectedAlertItem As Object

    ''' <summary>
    ''' Holds one AlertUnit per non-dismissed alert, in the same order as AlertsList.
    ''' </summary>
    Private m_AlertItem As List(Of AlertUnit)

    ''' <summary>
    ''' Builds the unit list immediately, so alertsList must not be Nothing, since the query in
    ''' Initialize enumerates it.
    ''' </summary>
    Public Sub New(ByVal alertsList As List(Of Alert))
        Me.m_AlertsList = alertsList
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Leaves both lists unset; AlertItem stays Nothing until assigned through its property.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Replaces m_AlertItem with a new list on each call, so units from an earlier call are dropped
    ''' rather than updated. It runs at construction and again after each successful dismissal.
    ''' </summary>
    Private Sub Initialize()
        m_AlertItem = New List(Of AlertUnit)
        'REM Create the AlertsList
        Dim AlertsSorted = From _Alert In Me.AlertsList Where _Alert.IsDismissed = False

        ' The query is deferred and runs here; it keeps list order despite its name. For example,
        ' with three alerts where the second has IsDismissed True, two units are built.
        For Each _Alert In AlertsSorted
            Dim SubList As New List(Of AlertItems)
            Dim NewAlertItem As AlertItems

            'Check for Item to see if it has an EndDate
            If _Alert.EndDate IsNot Nothing Then
                ' Picks one of four AlertItems overloads from whether EndDate and ParticipantName
                ' are present. An alert with no participant leaves AlertName Nothing, and one with
                ' no EndDate leaves the item's end date null.
                If _Alert.ParticipantName IsNot Nothing Then
                    'REM Create Alert item
                    NewAlertItem = New AlertItems(_Alert.AlertTitle, _Alert.ParticipantName, _Alert.StartDate, _Alert.EndDate.Value, _Alert.AlertText, _Alert)
                Else
                    'REM Create Alert item
                    NewAlertItem = New AlertItems(_Alert.AlertTitle, _Alert.StartDate, _Alert.EndDate.Value, _Alert.AlertText, _Alert)
                End If

            Else
                If _Alert.ParticipantName IsNot Nothing Then
                    'REM Create Alert item
                    NewAlertItem = New AlertItems(_Alert.AlertTitle, _Alert.ParticipantName, _Alert.StartDate, _Alert.AlertText, _Alert)
                Else
                    'REM Create Alert item
                    NewAlertItem = New AlertItems(_Alert.AlertTitle, _Alert.StartDate, _Alert.AlertText, _Alert)
                End If
            End If

            ' Close and dismiss requests from the detail view reach this instance through these
            ' handlers, where selection and dismissal are handled.
            AddHandler NewAlertItem.AlertItemClosed, AddressOf OnAlertItemClosed
            AddHandler NewAlertItem.AlertItemDismissed, AddressOf OnDismissAlert
            SubList.Add(NewAlertItem)
            ' Each unit wraps a single-element list, so AlertUnit.OnAlertClicked always reports
            ' this item at index 0.
            Me.m_AlertItem.Add(New AlertUnit(SubList))
            REM End Create the AlertItemList
        Next
        REM End Create the AlertsList

        For Each item In m_AlertItem
            AddHandler item.AlertItemClicked, AddressOf OnAlertItemClicked
        Next

        ' m_AlertItem was replaced directly rather than through the property, so bindings are told
        ' about the new list here.
        Me.RaisePropertyChanged("AlertItem")

        REM Reload configuration
        Tormevo.Model.Configuration.Load()

        ' The previously selected AlertItems is not in the rebuilt list, so the selection is
        ' cleared; the setter also refreshes AlertDetailVisible.
        Me.SelectedAlertItem = Nothing

    End Sub


    Public Property AlertsList() As List(Of Alert)
        Get
            Return Me.m_AlertsList
        End Get
        Set(ByVal value As List(Of Alert))
            Me.m_AlertsList = value
        End Set
    End Property

    ''' <summary>
    ''' True whenever any selection exists, which happens only after a unit has been clicked.
    ''' </summary>
    Public ReadOnly Property AlertDetailVisible() As Boolean
        Get
            Return Me.SelectedAlertItem IsNot Nothing
        End Get
    End Property

    Public Property SelectedAlertItem() As Object
        Get
            Return Me.m_SelectedAlertItem
        End Get
        Set(ByVal value As Object)
            ' AlertDetailVisible is derived from this value, so both change notifications are
            ' raised together.
            Me.m_SelectedAlertItem = value
            Me.RaisePropertyChanged("SelectedAlertItem")
            Me.RaisePropertyChanged("AlertDetailVisible")
        End Set
    End Property

    ''' <summary>
    ''' Every branch ends with Item selected. The one exception is when the same instance is already
    ''' selected; then the setter is not run, so no change notifications are raised.
    ''' </summary>
    Sub OnAlertItemClicked(ByRef Item As AlertItems)
        If SelectedAlertItem Is Nothing Then
            SelectedAlertItem = Item
        Else
            If TypeOf (SelectedAlertItem) Is AlertItems Then
                ' Items are matched by reference. Clicking the alert that is already
                ' selected keeps the current selection.
                If Item IsNot DirectCast(SelectedAlertItem, AlertItems) Then
                    SelectedAlertItem = Item
                End If
            Else
                SelectedAlertItem = Item
            End If
        End If
    End Sub
    ''' <summary>
    ''' Raised through an item's CloseCommand; it hides the detail view by clearing the selection.
    ''' </summary>
    Sub OnAlertItemClosed()
        Me.SelectedAlertItem = Nothing
    End Sub

    Public Property AlertItem() As List(Of AlertUnit)
        Get
            Return Me.m_AlertItem
        End Get
        Set(ByVal value As List(Of AlertUnit))
            Me.m_AlertItem = value
        End Set
    End Property

    ''' <summary>
    ''' Acts on the current selection rather than on the item that raised the event. With no
    ''' selection the cast yields Nothing and nothing happens. If the alert has neither a
    ''' FamilyAlert nor a VendorAlert, the list is not rebuilt.
    ''' </summary>
    Private Sub OnDismissAlert()
        Dim AlertItemVMRemoved As Alerts.AlertItems = DirectCast(SelectedAlertItem, AlertItems)

        If AlertItemVMRemoved IsNot Nothing Then

            Dim AlertVMRemoved As Alert = AlertItemVMRemoved.AlertVM
            If AlertVMRemoved.FamilyAlert IsNot Nothing Then
                AlertVMRemoved.FamilyAlert.Update()

                ' Falls back to the displayed header when the family alert has no title.
                If AlertVMRemoved.FamilyAlert.Title IsNot Nothing Then
                    PostStatusMessage(String.Format(StringTable.Family.Alerts.InformationMessages.DismissedAlert, AlertVMRemoved.FamilyAlert.Title))
                Else
                    PostStatusMessage(String.Format(StringTable.Family.Alerts.InformationMessages.DismissedAlert, AlertItemVMRemoved.AlertHeader))
                End If

                ' Rebuilds the units from each alert's current IsDismissed value and clears the
                ' selection.
                Me.Initialize()

            ElseIf AlertVMRemoved.VendorAlert IsNot Nothing Then
                AlertVMRemoved.VendorAlert.Update()
                PostStatusMessage(String.Format(StringTable.Vendor.Alerts.InformationMessages.DismissedAlert, AlertVMRemoved.VendorAlert.Title))
                Me.Initialize()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Display wrapper around one Alert. Its commands only raise events, and the parent Alerts
    ''' instance decides what closing or dismissing does.
    ''' </summary>
    Public Class AlertItems
        Public Event AlertItemClosed()
        Public Event AlertItemDismissed()


        Private m_AlertHeader As String
        Private m_AlertName As String
        Private m_AlertDate As DateTime
        ''' <summary>
        ''' Nullable so that items built by the overloads without an end date can keep "no end date"
        ''' as null.
        ''' </summary>
        Private m_AlertEndDate As DateTime?
        Private m_AlertDescription As String
        Private m_AlertVM As Alert

        REM Show Start and End Date of the Event
        Public Sub New(ByVal AlertHeader As String, _
                       ByVal AlertName As String, _
                       ByVal AlertDate As DateTime, _
                       ByVal AlertEndDate As Date, _
                       ByVal AlertDescription As String, _
                       ByVal alertVM As Alert)

            Me.m_AlertHeader = AlertHeader
            Me.m_AlertName = AlertName
            Me.m_AlertDate = AlertDate
            Me.m_AlertEndDate = AlertEndDate
            Me.m_AlertDescription = AlertDescription
            Me.m_AlertVM = alertVM

        End Sub

        REM Show Start and End Date of the Event and Event is not a person
        Public Sub New(ByVal AlertHeader As String, _
                       ByVal AlertDate As DateTime, _
                       ByVal AlertEndDate As Date, _
                       ByVal AlertDescription As String, _
                       ByVal alertVM As Alert)

            Me.m_AlertHeader = AlertHeader
            Me.m_AlertDate = AlertDate
            Me.m_AlertEndDate = AlertEndDate
            Me.m_AlertDescription = AlertDescription
            Me.m_AlertVM = alertVM

        End Sub

        REM Show Start Date of the Event
        Public Sub New(ByVal AlertHeader As String, _
                       ByVal AlertName As String, _
                       ByVal AlertDate As DateTime, _
                       ByVal AlertDescription As String, _
                       ByVal alertVM As Alert)

            Me.m_AlertHeader = AlertHeader
            Me.m_AlertName = AlertName
            Me.m_AlertDate = AlertDate
            Me.m_AlertDescription = AlertDescription
            Me.m_AlertVM = alertVM

        End Sub

        REM Show Start Date of the Event for Non Persons
        Public Sub New(ByVal AlertHeader As String, _
                       ByVal AlertDate As DateTime, _
                       ByVal AlertDescription As String, _
                       ByVal alertVM As Alert)

            Me.m_AlertHeader = AlertHeader
            Me.m_AlertDate = AlertDate
            Me.m_AlertDescription = AlertDescription
            Me.m_AlertVM = alertVM

        End Sub

        Public Property AlertHeader As String
            Get
                Return Me.m_AlertHeader
            End Get
            Set(ByVal value As String)
                Me.m_AlertHeader = value
            End Set
        End Property

        Public Property AlertName As String
            Get
                Return Me.m_AlertName
            End Get
            Set(ByVal value As String)
                Me.m_AlertName = value
            End Set
        End Property

        Public Property AlertDate As DateTime
            Get
                Return Me.m_AlertDate
            End Get
            Set(ByVal value As DateTime)
                Me.m_AlertDate = value
            End Set
        End Property

        ''' <summary>
        ''' When no end date was given, the getter returns Nothing, which for DateTime is
        ''' DateTime.MinValue, so a binding sees that value rather than an empty one.
        ''' </summary>
        Public Property AlertEndDate As DateTime
            Get
                If Me.m_AlertEndDate IsNot Nothing Then
                    Return Me.m_AlertEndDate.Value
                Else
                    Return Nothing
                End If


            End Get
            Set(ByVal value As DateTime)
                ' The setter always stores a value, so after any assignment the item has an end
                ' date.
                Me.m_AlertEndDate = value
            End Set
        End Property

        Public Property AlertDescription As String
            Get
                Return Me.m_AlertDescription
            End Get
            Set(ByVal value As String)
                Me.m_AlertDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes go straight to the wrapped Alert, which is the flag Initialize filters
        ''' on.
        ''' </summary>
        Public Property IsDismissed As Boolean
            Get
                Return AlertVM.IsDismissed
            End Get
            Set(ByVal value As Boolean)
                AlertVM.IsDismissed = value
            End Set
        End Property
        Public ReadOnly Property CreatedBy As String
            Get
                Return AlertVM.CreatedBy
            End Get
        End Property
        Public ReadOnly Property CreatedDate As DateTime
            Get
                Return AlertVM.CreatedDate
            End Get
        End Property
        Public Property AlertVM As Alert
            Get
                Return Me.m_AlertVM
            End Get
            Set(ByVal value As Alert)
                Me.m_AlertVM = value
            End Set
        End Property

        ''' <summary>
        ''' Each read creates a new RelayCommand, and no CanExecute predicate is passed.
        ''' </summary>
        Public ReadOnly Property CloseCommand As ICommand
            Get
                Return New RelayCommand(AddressOf Me.OnAlertClosed)
            End Get

        End Property

        Public Sub OnAlertClosed(ByVal Parameter As Object)
            RaiseEvent AlertItemClosed()
        End Sub

        Public ReadOnly Property DismisssCommand As ICommand
            Get
                ' Dismissing is allowed only while the current page's view model is not read-only;
                ' that state is read from NavigationManager each time the predicate is evaluated.
                Return New RelayCommand(AddressOf Me.OnDismissAlert, Function(x) Not NavigationManager.CurrentPage.ViewModel.PageIsReadOnly)
            End Get
        End Property

        Public Sub OnDismissAlert(ByVal value As Object)
            RaiseEvent AlertItemDismissed()
        End Sub

    End Class

    ''' <summary>
    ''' Groups items behind one click command, and a click reports only the first item.
    ''' </summary>
    Public Class AlertUnit
        Inherits ViewModelBase

        Dim _Items As List(Of AlertItems)

        Public Sub New(ByVal Items As List(Of AlertItems))
            Me._Items = Items
        End Sub

        Public Property Items() As List(Of AlertItems)
            Get
                Return Me._Items
            End Get
            Set(ByVal value As List(Of AlertItems))
                Me._Items = value
            End Set
        End Property

        Public ReadOnly Property AlertClickCommand As ICommand
            Get
                Return New RelayCommand(AddressOf Me.OnAlertClicked)
            End Get
        End Property

        Public Sub OnAlertClicked(ByVal Parameter As Object)
            ' Requires at least one item; units built by Initialize always hold exactly one.
            RaiseEvent AlertItemClicked(Me._Items(0))
        End Sub
        ''' <summary>
        ''' Declared ByRef, so the handler receives the item by reference, matching
        ''' OnAlertItemClicked's signature.
        ''' </summary>
        Public Event AlertItemClicked(ByRef Item As AlertItems)
    End Class

End Class
