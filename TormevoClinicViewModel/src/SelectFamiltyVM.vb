' A view model for a popup that picks a family by searching for a person. It creates an embedded
' FamilySearch on first use and listens to its search, activation and selection events. When a
' person is chosen, it uses that person's Family, or loads it by FamilyID if none is attached, and
' passes it on through FamilySelected or FamilyResultSelected wrapped in SelectFamiltyEventArgs.
' Selecting or cancelling closes the popup by clearing ShowPopup, and validation errors from this
' object and the search are reported together.
Imports System.Windows.Input
Imports System.ComponentModel
Imports Tormevo.Model

Public Class SelectFamily
    Inherits ViewModelBase

    Public Event FamilySelected(sender As Object, e As SelectFamiltyEventArgs)
    Public Event FamilyResultSelected(sender As Object, e As SelectFamiltyEventArgs)
    Public Event Cancelled()


#Region " Constructors "

    ' Default constructor
    Public Sub New()

        Me.ListenforErrorChanges = True
    End Sub


#End Region

    Private m_FamilySearchVM As FamilySearch

    Public ReadOnly Property FamilySearchVM As FamilySearch
        Get

            ' The search object is built on first read, so its handlers are attached once and
            ' repeated reads do not register duplicates.
            If m_FamilySearchVM Is Nothing Then

                m_FamilySearchVM = New FamilySearch(True, False, Nothing)
                m_FamilySearchVM.CanCreateFamily = False
                m_FamilySearchVM.CanPrintLabels = False
                AddHandler m_FamilySearchVM.OnSearchClicked, New FamilySearch.OnSearchClickedEventHandler(AddressOf OnFamilySearch)
                AddHandler m_FamilySearchVM.SearchResultActivated, New FamilySearch.SearchResultActivatedEventHandler(AddressOf OnSearchResultActivated)
                AddHandler m_FamilySearchVM.OnSearchResultSelection, AddressOf OnFamilyResultSelection
            End If
            Return m_FamilySearchVM
        End Get
    End Property

    Private m_ShowPopup As Boolean

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' The page is never read-only here: the getter always returns False, and the setter ignores
    ''' the value but still raises the change notice.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property
    Public Overrides ReadOnly Property ValidationErrors() As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim enumerator As IEnumerable(Of Tuple(Of String, MessageType))

            enumerator = MyBase.ValidationErrors
            ' Reading FamilySearchVM creates the search object if needed, so its errors are
            ' appended after the base errors.
            If Not FamilySearchVM Is Nothing Then
                enumerator = enumerator.Concat(FamilySearchVM.ValidationErrors)
            End If

            Return enumerator

        End Get
    End Property

#Region " Commands "

    Public ReadOnly Property SelectCommand As ICommand
        Get
            ' A new command is built on each read, and it can run only while the search has a
            ' selected person.
            Return New RelayCommand(AddressOf OnSelect, Function() Me.FamilySearchVM.SelectedPerson IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

    Private Sub OnSearchResultActivated()

        ' Blocks the calling thread for 100 ms, then handles the activation exactly like the
        ' Select command.
        Threading.Thread.Sleep(100)
        OnSelect(Nothing)

    End Sub

    ''' <summary>
    ''' Unlike OnSelect, this raises FamilyResultSelected and leaves the popup open. It throws if no
    ''' person is selected, and the event args throw if the family cannot be resolved.
    ''' </summary>
    Private Sub OnFamilyResultSelection()
        'Convert Person to family
        If Me.FamilySearchVM.SelectedPerson IsNot Nothing Then
            Dim selectedFamily As Model.Family = Me.FamilySearchVM.SelectedPerson.Family
            If selectedFamily Is Nothing Then
                'Must get the family data 
                selectedFamily = Model.Family.GetFamily(Me.FamilySearchVM.SelectedPerson.FamilyID)
            End If

            RaiseEvent FamilyResultSelected(Me, New SelectFamiltyEventArgs(selectedFamily))

        Else
            Throw New ArgumentNullException("SelectedPerson", "Selected person object can not be null")
        End If

    End Sub

    Private Sub OnSelect(ByVal param As Object)

        If Me.FamilySearchVM.SelectedPerson IsNot Nothing Then
            Dim selectedFamily As Model.Family = Me.FamilySearchVM.SelectedPerson.Family
            If selectedFamily Is Nothing Then
                'Must get the family data 
                selectedFamily = Model.Family.GetFamily(Me.FamilySearchVM.SelectedPerson.FamilyID)
            End If

            ' ShowPopup is cleared only after this event, so if an exception is thrown above, the
            ' popup stays open.
            RaiseEvent FamilySelected(Me, New SelectFamiltyEventArgs(selectedFamily))
        Else
            Throw New ArgumentNullException("SelectedPerson", "Selected person object can not be null")
        End If

        Me.ShowPopup = False
    End Sub

    Private Sub OnCancel(ByVal param As Object)
        ' The popup is closed before Cancelled is raised, so listeners already see ShowPopup as
        ' False.
        Me.ShowPopup = False
        RaiseEvent Cancelled()

    End Sub

    Private Sub OnFamilySearch()
        ' The error summary is shown if either this object or the search is invalid.
        If Me.IsValid AndAlso Me.FamilySearchVM.IsValid Then
            Me.IsValidationErrorSummaryVisible = False
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
        ' Creating families and printing labels are turned off again after every search. This uses
        ' the field directly because the property getter has already built it.
        m_FamilySearchVM.CanCreateFamily = False
        m_FamilySearchVM.CanPrintLabels = False
    End Sub


    Public Sub ReloadFamilySearch()
        RaisePropertyChanged()

    End Sub

End Class

''' <summary>
''' The object holds data sent in the event Or commands to the parent.
''' </summary>
''' <remarks></remarks>
Public Class SelectFamiltyEventArgs
    Inherits EventArgs

    Private m_SelectedFamily As Model.Family

#Region " Constructors "

    ' Default constructor
    Public Sub New(ByVal selFamily As Model.Family)

        ' Event receivers can rely on SelectedFamily never being Nothing, because construction
        ' fails otherwise.
        If selFamily Is Nothing Then
            Throw New ArgumentNullException("SelectedFamily", "Selected family object can not be null")
        End If

        m_SelectedFamily = selFamily
    End Sub

#End Region

    Public ReadOnly Property SelectedFamily As Model.Family
        Get
            Return m_SelectedFamily
        End Get
    End Property

End Class
