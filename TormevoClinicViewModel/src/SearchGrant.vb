Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Grant search page. Setting either filter runs the search at once on the calling thread, and
''' every search replaces the whole result collection.
''' </summary>
Public Class SearchGrant
    Inherits ViewModelBase

#Region "Class variables"
    Private m_GrantDelete As GrantHelper

    Private m_SelectedGrantTypeID As Integer = 0
    ''' <summary>
    ''' The default year key is the previous calendar year. Because year keys are one less than
    ''' their labels, the current year's label is shown as selected.
    ''' </summary>
    Private m_SelectedGrantYear As Integer = (Model.TormevoDate.Today.Year - 1)
    Private m_GrantTypes As Dictionary(Of Integer, String)
    Private m_GrantYears As Dictionary(Of Integer, String)
    Private m_SearchResults As ObservableCollection(Of GrantHelper)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        HelpLink = Help.Grant_Search
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the selected Grant Type 
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Property SelectedGrantTypeID() As Integer
        Get
            Return m_SelectedGrantTypeID
        End Get
        Set(value As Integer)
            ' The setter raises no PropertyChanged event. It reruns the search directly with the
            ' current type and year.
            m_SelectedGrantTypeID = value
            OnGrantSearch()

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected Grant Year
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public Property SelectedGrantYear() As Integer
        Get
            Return m_SelectedGrantYear
        End Get
        Set(value As Integer)
            m_SelectedGrantYear = value
            OnGrantSearch()
        End Set
    End Property

    ''' <summary>
    ''' Gets Grant Types
    ''' </summary>
    ''' <value>Dictionary(Of Integer, String)</value>
    ''' <returns>Dictionary(Of Integer, String)</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GrantTypes As Dictionary(Of Integer, String)
        Get
            If m_GrantTypes Is Nothing Then
                m_GrantTypes = New Dictionary(Of Integer, String)
                ' Key 0 stands for "All" and is passed unchanged to GetAllGrants. A configured
                ' grant type with ID 0 would make Add throw a duplicate key error, and duplicate
                ' configured IDs make ToDictionary throw.
                m_GrantTypes.Add(0, "All")
                For Each pair In Model.Configuration.Current.GrantTypes.ToDictionary(Function(i) i.ID, Function(i) i.Name)
                    m_GrantTypes.Add(pair.Key, pair.Value)
                Next
            End If
            Return m_GrantTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets Grant Years
    ''' </summary>
    ''' <value>Dictionary(Of Integer, String)</value>
    ''' <returns>Dictionary(Of Integer, String)</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GrantYears As Dictionary(Of Integer, String)
        Get
            If m_GrantYears Is Nothing Then
                m_GrantYears = New Dictionary(Of Integer, String)
                m_GrantYears.Add(0, "All")
                ' With current year Y, labels run from Y + 2 down to 2000 and keys run from Y + 1
                ' down to 1999. Key 0 is reserved for "All".
                Dim maxYear As Integer = Model.TormevoDate.Today.Year + 2
                For year As Integer = maxYear To 2000 Step -1
                    ' The key is always the label minus one. For example, the label for year Y has
                    ' key Y - 1, which is the default in m_SelectedGrantYear.
                    m_GrantYears.Add(year - 1, year.ToString())
                Next
            End If
            Return m_GrantYears
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets Search Result
    ''' </summary>
    ''' <value>ObservableCollection(Of GrantHelper)</value>
    ''' <returns>ObservableCollection(Of GrantHelper)</returns>
    ''' <remarks></remarks>
    Public Property SearchResults() As ObservableCollection(Of GrantHelper)
        Get
            Return m_SearchResults
        End Get
        Set(value As ObservableCollection(Of GrantHelper))
            m_SearchResults = value
            RaisePropertyChanged("SearchResults")
        End Set
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' Execute to search Grants
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnGrantSearch()
        ' Grid rows are replaced as a whole on each search, so any selection in the old collection
        ' is lost.
        Dim Grants As IList(Of Model.Grant) = Model.Grant.GetAllGrants(SelectedGrantTypeID, SelectedGrantYear)
        Dim ResultList As New List(Of GrantHelper)
        For Each Grant In Grants
            ResultList.Add(New GrantHelper(Grant))
        Next
        SearchResults = New ObservableCollection(Of GrantHelper)(ResultList)
    End Sub

    ''' <summary>
    ''' Execute on Delete Grant
    ''' </summary>
    ''' <param name="Helper"></param>
    ''' <remarks></remarks>
    Private Sub OnGrantDelete(ByVal Helper As Object)
        ' Nothing is ignored. The row is kept in a field because the confirmation callback
        ' receives only the button result.
        If Helper Is Nothing = False Then
            Dim DeletedHelperItem As GrantHelper = CType(Helper, GrantHelper)
            m_GrantDelete = DeletedHelperItem
            ShowMessageBox(StringTable.Finance.Grant.PromptMessages.DeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)
        End If

    End Sub

    ''' <summary>
    ''' Delete a Grant confirm message
    ''' </summary>
    ''' <param name="e">MessageBoxButtonPressedEventArgs</param>
    ''' <remarks></remarks>
    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Try
                ' The steps run in order: flag the grant, save it, finish the soft deletion by ID,
                ' then remove the row. If any step throws, the row stays in the grid and a warning
                ' is posted. Steps that already ran are not undone here.
                m_GrantDelete.Grant.IsDeleted = True
                m_GrantDelete.Grant.AddorUpdate()
                Model.Grant.FinishSoftDeletionOfGrant(m_GrantDelete.Grant.ID)
                SearchResults.Remove(m_GrantDelete)
                PostStatusMessage(StringTable.Finance.Grant.InformationMessages.GrantDeleteSuccess, StatusMessageTypeEnum.Informational)
            Catch ex As Exception
                PostStatusMessage(StringTable.Finance.Grant.InformationMessages.GrantDeleteFail, StatusMessageTypeEnum.Warning)
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Navigate to Edit Grant
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnGrantEdit(ByVal NavigateTo As Object)
        If NavigateTo Is Nothing = False Then
            ' CType throws InvalidCastException if the parameter is not a GrantHelper.
            Dim SelectedGrant As Model.Grant = CType(NavigateTo, GrantHelper).Grant
            Dim ManageGrant As New ManageGrant(SelectedGrant)
            Dim Payload As New NavMgrNavigationPayload
            Payload.View = "ManageGrant"
            Payload.ViewModel = ManageGrant
            ' Edit sends a payload whose ManageGrant view model is built from the selected grant.
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(Payload)
        End If

    End Sub

    ''' <summary>
    ''' Searches the Grants when the page loads
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnPageLoad(ByVal e As Object)

        ' The first search uses the defaults: all grant types, with the current year's label
        ' selected.
        OnGrantSearch()
    End Sub

    ''' <summary>
    ''' Navigate to create new grant.
    ''' </summary>
    ''' <param name="NavigateTo">Object</param>
    ''' <remarks></remarks>
    Private Sub OnCreateNewGrant(ByVal NavigateTo As Object)
        ' Create publishes only the view name, with no payload and no grant.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("ManageGrant")
    End Sub

    ''' <summary>
    ''' Cancel button click sub
    ''' </summary>
    ''' <param name="NavigateTo">Object</param>
    ''' <remarks></remarks>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub
#End Region

#Region "Commands"
    ''' <summary>
    ''' Command run when the page loads
    ''' </summary>
    ''' <value>RelayCommand</value>
    ''' <returns>RelayCommand</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnPageLoad))
        End Get
    End Property

    ''' <summary>
    ''' Gets the EditGrantCommand for Edit buttons on grid row
    ''' </summary>
    ''' <value>RelayCommand</value>
    ''' <returns>RelayCommand</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EditGrantCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnGrantEdit, AddressOf EditGrant_CanExecute)
        End Get
    End Property
    ''' <summary>
    ''' Determines User access level
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function EditGrant_CanExecute(ByVal sender As Object) As Boolean
        ' Edit and create share the same Finance_Grant access check.
        Return SecurityManager.HasAccess(Model.SecurityFunctionEnum.Finance_Grant, True)

    End Function
    ''' <summary>
    ''' Gets the DeleteGrantCommand for Delete buttons on grid row
    ''' </summary>
    ''' <value>RelayCommand</value>
    ''' <returns>RelayCommand</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DeleteGrantCommand As ICommand
        Get
            ' Delete is enabled only by PageIsReadOnly. It does not use the Finance_Grant access
            ' check.
            Return New RelayCommand(AddressOf OnGrantDelete, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Gets the CreateNewGrantCommand at Search Grant page for create new grant button
    ''' </summary>
    ''' <value>RelayCommand</value>
    ''' <returns>RelayCommand</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CreateNewGrantCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCreateNewGrant, AddressOf CreateGrant_CanExecute)
        End Get
    End Property

    ''' <summary>
    ''' Determines User access level
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function CreateGrant_CanExecute(ByVal sender As Object) As Boolean
        Return SecurityManager.HasAccess(Model.SecurityFunctionEnum.Finance_Grant, True)
    End Function

    ''' <summary>
    ''' Gets the CancelCommand at Search Grant page for cancel button
    ''' </summary>
    ''' <value>RelayCommand</value>
    ''' <returns>RelayCommand</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

End Class

#Region "Class"
''' <summary>
''' Helper class for grant grid record
''' </summary>
''' <remarks></remarks>
Public Class GrantHelper

#Region "Class variables"
    Private m_Grant As Model.Grant
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Grant">Grant</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Grant As Model.Grant)
        m_Grant = Grant
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the Grant Type
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As String
        Get
            ' A grant with no GrantType throws NullReferenceException here when the grid reads
            ' this column.
            Return m_Grant.GrantType.Name
        End Get
    End Property

    ''' <summary>
    ''' Gets the Grant Title
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Title() As String
        Get
            Return m_Grant.GrantTitle
        End Get
    End Property

    ''' <summary>
    ''' Gets the Grant Start Date
    ''' </summary>
    ''' <value>Date</value>
    ''' <returns>Date</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StartDate() As Date
        Get
            Return m_Grant.GrantStartDate
        End Get
    End Property

    ''' <summary>
    ''' Gets the Grant end date
    ''' </summary>
    ''' <value>Date</value>
    ''' <returns>Date</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EndDate() As Date
        Get
            Return m_Grant.GrantEndDate
        End Get
    End Property

    ''' <summary>
    ''' Gets the current GADAmount
    ''' </summary>
    ''' <value>Decimal?</value>
    ''' <returns>Decimal?</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentGADAmount() As Decimal?
        Get
            ' Without a current award document the amount is 0, not Nothing, so the grid shows
            ' zero.
            Dim CGAAmount As Decimal? = If(Not m_Grant.CurrentGrantAwardDocument Is Nothing,
                                            m_Grant.CurrentGrantAwardDocument.GrantAwardAmount, 0D)
            Return CGAAmount
        End Get
    End Property

    ''' <summary>
    ''' Gets the Grant object
    ''' </summary>
    ''' <value>Grant</value>
    ''' <returns>Grant</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Grant() As Model.Grant
        Get
            Return m_Grant
        End Get
    End Property
#End Region

End Class

#End Region
