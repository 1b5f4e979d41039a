' Shows a paged grid of EBT redemption discrepancies and lets the user dismiss the ones they
' select. The constructor wraps GetPage and GetRecordCount in a paging controller. Initialize then
' subscribes OnPageUpdated, sets the page size and an empty filter, and asks for a page. Each page
' that arrives is wrapped into RedemptionDiscrepancyHelper rows, which carry a selection flag that
' SelectAll can set on every row at once. OnSave sends the selected IDs to the model and reloads
' the page on success, and OnCancel publishes a navigate-back event.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class EBTRedemptionDiscrepancies
    Inherits ViewModelBase

#Region " Declarations "

#Region " Private Fields "
    ''' <summary>
    ''' Holds only the rows of the current page. It stays Nothing until the first page arrives, and
    ''' each page update replaces it with a new list, so earlier rows and their selections are
    ''' dropped.
    ''' </summary>
    Private m_EBTRedemptionDiscrepancies As List(Of RedemptionDiscrepancyHelper)
    Private m_PagingController As PagingFilteredDataGridController(Of Model.EBTRedemptionDiscrepancySearchObject)
    Private m_TotalCount As Integer
    Private m_SelectAll As Boolean
#End Region

#End Region ' Declarations

#Region " Constructors "
    ''' <summary>
    ''' Default constructor for the EBT Redemption Discrepancies
    ''' </summary>
    Public Sub New()
        Me.HelpLink = Help.EBT_Redemption_Discrepancies
        ' The controller must exist before Initialize runs, because Initialize attaches its
        ' handler and calls UpdatePage on it.
        Me.PagingController = New PagingFilteredDataGridController(Of Model.EBTRedemptionDiscrepancySearchObject)(AddressOf Me.GetPage, AddressOf Me.GetRecordCount)
        Me.Initialize()
    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' The view is told of a change only when OnPageUpdated assigns a whole new list. Changes to
    ''' individual rows are reported by the rows themselves.
    ''' </summary>
    Public ReadOnly Property EBTRedemptionDiscrepancies As List(Of RedemptionDiscrepancyHelper)
        Get
            Return m_EBTRedemptionDiscrepancies
        End Get
    End Property

#End Region ' Properties

#Region " Shared Properties "
    ''' <summary>
    ''' Contains the paging controller for the data grid
    ''' </summary>
    ''' <value>The paging controller that will manage all of the paging behavior</value>
    ''' <returns>The paging controller for the data grid</returns>
    Public Property PagingController() As PagingFilteredDataGridController(Of Model.EBTRedemptionDiscrepancySearchObject)
        Get
            Return m_PagingController
        End Get
        Private Set(ByVal value As PagingFilteredDataGridController(Of Model.EBTRedemptionDiscrepancySearchObject))
            m_PagingController = value
        End Set
    End Property

    ''' <summary>
    ''' Total count of EBT Redemption Discrepancies
    ''' </summary>
    ''' <returns>count of EBT Redemption Discrepancies</returns>
    Public Property TotalCount As Integer
        Get
            Return m_TotalCount
        End Get
        Set(value As Integer)
            m_TotalCount = value
            RaisePropertyChanged("TotalCount")
        End Set
    End Property

    ''' <summary> Select All property for the grid. Setting it selects or deselects every row.</summary>
    ''' <value>Whether all rows are selected</value>
    ''' <returns>Whether all rows are selected</returns>
    Public Property SelectAll() As Boolean
        Get
            Return Me.m_SelectAll
        End Get
        Set(ByVal value As Boolean)
            Me.m_SelectAll = value
            ' Before the first page, or on an empty page, no row is touched, but the flag is still
            ' stored and the change is still raised.
            If m_EBTRedemptionDiscrepancies IsNot Nothing AndAlso m_EBTRedemptionDiscrepancies.Count <> 0 Then
                For Each item In m_EBTRedemptionDiscrepancies
                    ' Only rows whose flag differs are set, so rows that already match raise no
                    ' IsSelected change.
                    If (item.IsSelected = value) = False Then
                        item.IsSelected = value
                    End If
                Next
            End If
            RaisePropertyChanged("SelectAll")
        End Set
    End Property
#End Region

#Region " Subroutines and Functions "

    ''' <summary>
    ''' Initialize the ViewModel, set up all methods
    ''' </summary>
    Private Sub Initialize()
        ' The handler is attached before UpdatePage, so the first page's result reaches
        ' OnPageUpdated.
        AddHandler Me.PagingController.PageUpdated, AddressOf OnPageUpdated
        Me.PagingController.PageSize = 50

        'Create criteria and set it as the filter
        Me.PagingController.Filter = Me.CreateFilter()

        Me.PagingController.UpdatePage()
    End Sub

    ''' <summary>
    ''' Create an EBTRedemptionDiscrepancySearchObject filter
    ''' </summary>
    ''' <returns>Instantiates a new EBTRedemptionDiscrepancySearchObject with parameters and returns it</returns>
    Private Function CreateFilter() As Model.EBTRedemptionDiscrepancySearchObject
        ' No criteria are set, so the search uses the object's defaults.
        Dim EBTRedemptionDiscrepancyToSearch As New Model.EBTRedemptionDiscrepancySearchObject()
        Return EBTRedemptionDiscrepancyToSearch
    End Function

    Private Sub OnPageUpdated(ByVal page As System.Collections.IEnumerable)
        ' A Nothing page leaves the previous rows and their selections in place.
        If (page IsNot Nothing) Then
            m_EBTRedemptionDiscrepancies = New List(Of RedemptionDiscrepancyHelper)

            ' Each item is cast to the search object type, so an item of any other type throws
            ' InvalidCastException.
            For Each EBTRedemptionDiscrepancy As Model.EBTRedemptionDiscrepancySearchObject In page
                m_EBTRedemptionDiscrepancies.Add(New RedemptionDiscrepancyHelper(EBTRedemptionDiscrepancy))
            Next
            RaisePropertyChanged("EBTRedemptionDiscrepancies")
        End If
    End Sub

    Private Sub OnSave(Param As Object)
        If m_EBTRedemptionDiscrepancies IsNot Nothing AndAlso m_EBTRedemptionDiscrepancies.Where(Function(D) D.IsSelected).Any Then
            Dim IDs As List(Of Integer) = m_EBTRedemptionDiscrepancies.Where(Function(D) D.IsSelected).Select(Function(D) D.ID).ToList
            If IDs.Count > 0 Then
                ' The selected rows are reported as dismissed only when SaveDismissals returns
                ' True. On False no message is shown, the page is not reloaded and the selection
                ' stays.
                Dim SaveSuccessful As Boolean = Model.RedemptionDiscrepancy.SaveDismissals(IDs)
                If SaveSuccessful Then
                    PostStatusMessage("Selected rows have been dismissed.")
                    ' The reload goes back through GetPage, which also clears SelectAll.
                    PagingController.UpdatePage()
                End If
            End If
        End If
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Function GetPage(ByVal startRecord As Integer, ByVal recordCount As Integer, ByVal sortFields As List(Of SortDescription), filter As EBTRedemptionDiscrepancySearchObject) As IEnumerable
        ' Clearing SelectAll walks the rows still on screen and unchecks them, and it resets the
        ' header checkbox before the new page replaces the list.
        SelectAll = False
        ' The model call takes the record count before the start record, which is the reverse of
        ' this method's parameter order.
        Return Model.RedemptionDiscrepancy.GetEBTRedemptionDiscrepancies(False, recordCount, startRecord, sortFields, filter)
    End Function

    Private Function GetRecordCount(filter As EBTRedemptionDiscrepancySearchObject) As Integer

        ' Storing the count in TotalCount raises a change, so the bound total refreshes each time
        ' the controller asks for the count.
        TotalCount = Model.RedemptionDiscrepancy.GetEBTRedemptionDiscrepancyCount(False, filter)
        Return TotalCount
    End Function

#End Region

#Region " Commands "
    ''' <summary>
    ''' Gets the command to use when the save button is clicked.
    ''' </summary>
    ''' <returns>The best price save command.</returns>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            ' Each read returns a new RelayCommand bound to OnSave.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Gets the command to use when the cancel button is clicked.
    ''' </summary>
    ''' <returns>The best price cancel command.</returns>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "Classes"
    ''' <summary>
    ''' Adds a bindable selection flag to one search result. All other properties read straight
    ''' through to the wrapped model.
    ''' </summary>
    Public Class RedemptionDiscrepancyHelper
        Inherits ViewModelBase

        Private m_Model As Model.EBTRedemptionDiscrepancySearchObject
        Private m_IsSelected As Boolean

        Public Sub New(ByVal Model As Model.EBTRedemptionDiscrepancySearchObject)
            m_Model = Model
        End Sub

        Public Property IsSelected As Boolean
            Get
                Return m_IsSelected
            End Get
            Set(value As Boolean)
                m_IsSelected = value
                RaisePropertyChanged("IsSelected")
            End Set
        End Property

        Public ReadOnly Property ID As Integer
            Get
                Return m_Model.ID
            End Get
        End Property

        Public ReadOnly Property FamilyWicID As String
            Get
                Return m_Model.FamilyWicID
            End Get
        End Property

        Public ReadOnly Property UniqueNumber As String
            Get
                ' Reading this throws NullReferenceException if the model has no
                ' RedemptionTransaction.
                Return m_Model.RedemptionTransaction.EBTUniqueTransactionID
            End Get
        End Property

        Public ReadOnly Property ParticipationMonthName As String
            Get
                ' The month is looked up again on every read. When no month is found, the result
                ' is String.Empty rather than Nothing.
                Dim ParticipationMonth = Model.ParticipationMonth.GetParticipationMonth(m_Model.RedemptionTransaction.ParticipationMonthID)
                If (ParticipationMonth IsNot Nothing) Then
                    Return ParticipationMonth.Description
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property Reason As String
            Get
                Return m_Model.Description
            End Get
        End Property

        Public ReadOnly Property IsMockParticipant As Boolean
            Get
                ' True whenever any mock participant ID is present, whatever its value.
                Return m_Model.MockParticipantID.HasValue
            End Get
        End Property

    End Class
#End Region


End Class
