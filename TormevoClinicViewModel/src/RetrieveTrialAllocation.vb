' Backs a popup that lists the trial allocations of the user's selected state agency and hands the
' picked one to other views. The list is filled once at construction; the grid binds its selection
' to SelectedAllocation, and both the select button and a grid double-click run the same handler,
' which publishes the selection through the event aggregator and closes the popup. Cancel only
' closes it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports Tormevo.Model
Imports System.Windows.Input

Public Class RetrieveTrialAllocation
    Inherits ViewModelBase


#Region "Properties and variables"
    ''' <summary>
    ''' Filled only by Initialize and exposed read-only, so the view keeps seeing the same
    ''' collection instance.
    ''' </summary>
    Private m_TrialAllocationList As New ObjectModel.ObservableCollection(Of CaseloadTrialAllocation)
    Private m_ShowPopup As Boolean
    Public Event SelectTrialAllocationButtonClicked(ByVal CaseloadTrialAllocation As CaseloadTrialAllocation)
    Private m_SelectedCaseloadTrialAllocation As CaseloadTrialAllocation

    Public ReadOnly Property TrialAllocationList() As ObjectModel.ObservableCollection(Of CaseloadTrialAllocation)
        Get
            Return m_TrialAllocationList
        End Get
    End Property
#End Region

#Region "Construtors"
    Public Sub New()
        Initialize()
    End Sub
#End Region

#Region "Methods"

    Private Sub Initialize()
        Dim allocationlist As New List(Of CaseloadTrialAllocation)

        '' Populate collection of trial allocations
        allocationlist = CaseloadTrialAllocation.GetAllTrialAllocations(AppUser.SelectedStateAgency.ID)
        ' A Nothing result leaves the list empty rather than failing; the change notice below is
        ' raised either way.
        If Not allocationlist Is Nothing Then
            For Each tmpCaseloadTrialAllocaiton In allocationlist
                Me.TrialAllocationList.Add(tmpCaseloadTrialAllocaiton)
            Next
        End If

        Me.RaisePropertyChanged("TrialAllocationList")

    End Sub

#Region "Handle Popup"

    ''' <summary>
    ''' The view binds its popup visibility to this; both OnCancel and OnSelectAllocation set it
    ''' False.
    ''' </summary>
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPopup = Value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property
#End Region

#Region "Commands"

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal param As Object)
        Me.ShowPopup = False
    End Sub

    Public ReadOnly Property SelectAllocationCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectAllocation)
        End Get
    End Property

    Public ReadOnly Property GridDoubleClickCommand() As System.Windows.Input.ICommand
        Get
            ' Uses the same handler as SelectAllocationCommand, so double-clicking a row acts
            ' exactly like pressing select.
            Return New RelayCommand(AddressOf OnSelectAllocation)
        End Get
    End Property

    Private Sub OnSelectAllocation(ByVal e As Object)
        ' Publishes whatever SelectedAllocation holds at this moment, then hides the popup.
        EventAggregatorservice.EventService.GetEvent(Of SelectTrialAllocationButtonClicked).Publish(Me.m_SelectedCaseloadTrialAllocation)
        Me.ShowPopup = False

    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Getter/setter methods for the SelectedAllocation property.
    ''' </summary>
    ''' <value>The selected TrialAllocation</value>
    ''' <returns>The selected TrialAllocation</returns>
    Public Property SelectedAllocation() As CaseloadTrialAllocation
        Get
            Return Me.m_SelectedCaseloadTrialAllocation
        End Get
        Set(ByVal value As CaseloadTrialAllocation)
            ' No change notice is raised, so the value is only pushed from the view and is not
            ' announced back to it.
            Me.m_SelectedCaseloadTrialAllocation = value
        End Set
    End Property


End Class

''' <summary>
''' Published when a trial allocation is picked in the popup; the payload is the picked allocation (Nothing when none was selected).
''' </summary>
Public Class SelectTrialAllocationButtonClicked
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of CaseloadTrialAllocation)
End Class
