Imports System.Collections.Generic
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

''' <summary>
''' Search page for the allocations of a fund
''' </summary>
''' <remarks></remarks>
Public Class SearchFundAllocation
    Inherits ViewModelBase

#Region "Class-level Variables"
    Private m_FundSelector As FundSelector
    Private m_Versions As Dictionary(Of Integer, String)
    Private m_SelectedVersion As Integer
    Private m_FundAllocationDetails As IEnumerable(Of FundAllocationDetailSearchResult)
    Private m_AuditDetails As AuditDetails
    Private m_FundBreakdownByGrant As FundBreakdownByGrant
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Create new instance of SearchFundAllocation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        HelpLink = Help.Search_Fund_Allocation
        ' The selector is checked against the fund allocation view permission.
        FundSelector = New FundSelector(SecurityFunctionEnum.Finance_FundAllocation_ViewPage)
        ' just put in a reference to the Agencies property to force an initial query of the data and prevent a lazy binding hang in the DropDownButtonEx control
        Dim initialAgencies = FundSelector.Agencies
        ' Any change to the fund, year or agency selection reloads the versions, and the grid
        ' reloads with them.
        AddHandler FundSelector.FundSelectorChanged, Sub() LoadVersions()
        ' Loads the versions for the selector's starting selection.
        LoadVersions()
    End Sub
#End Region

#Region "Editable Properties"

    ''' <summary>
    ''' Gets the Fund Selector component.
    ''' </summary>
    ''' <value>The Fund Selector component.</value>
    ''' <returns>FundSelector</returns>
    ''' <remarks>Must be private set for DataBinder Changed event to fire</remarks>
    Public Property FundSelector() As FundSelector
        Get
            Return m_FundSelector
        End Get
        Private Set(ByVal value As FundSelector)
            m_FundSelector = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the possible Versions for the selected Fund Allocation.
    ''' </summary>
    ''' <returns>Dictionary(Of Integer, String).</returns>
    ''' <remarks>May only be set within the class.</remarks>
    Public Property Versions() As Dictionary(Of Integer, String)
        Get
            Return m_Versions
        End Get
        Private Set(value As Dictionary(Of Integer, String))
            m_Versions = value
            RaisePropertyChanged("Versions")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected Version.
    ''' </summary>
    ''' <returns>Integer.</returns>
    Public Property SelectedVersion() As Integer
        Get
            Return m_SelectedVersion
        End Get
        Set(value As Integer)
            ' Choosing a version queries the grid again on a background task. The selected
            ' version is passed to both detail queries.
            m_SelectedVersion = value
            LoadFundAllocations()
            RaisePropertyChanged("SelectedVersion")
        End Set
    End Property

    ''' <summary>
    ''' Gets the Allocation Details for the specified Fund
    ''' </summary>
    ''' <returns>IEnumerable(Of FundAllocationDetailSearchResult).</returns>
    ''' <remarks>May only be set within the class.</remarks>
    Public Property FundAllocationDetails() As IEnumerable(Of FundAllocationDetailSearchResult)
        Get
            Return m_FundAllocationDetails
        End Get
        Private Set(value As IEnumerable(Of FundAllocationDetailSearchResult))
            m_FundAllocationDetails = value
            RaisePropertyChanged("FundAllocationDetails")
        End Set
    End Property

    ''' <summary>
    ''' Gets the Audit Details for the data displayed
    ''' </summary>
    ''' <returns>AuditDetails</returns>
    ''' <remarks></remarks>
    Public Property AuditDetails() As AuditDetails
        Get
            Return m_AuditDetails
        End Get
        Private Set(value As AuditDetails)
            m_AuditDetails = value
            RaisePropertyChanged("AuditDetails")
        End Set
    End Property

    ''' <summary>The breakdown by grant of the selected fund, once Breakdown has opened it.</summary>
    Public Property FundBreakdownByGrant() As FundBreakdownByGrant
        Get
            Return m_FundBreakdownByGrant
        End Get
        Private Set(value As FundBreakdownByGrant)
            m_FundBreakdownByGrant = value
            RaisePropertyChanged("FundBreakdownByGrant")
        End Set
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Shows what each grant put into the selected fund for the selected fiscal year and agency,
    ''' read from the state agency's fund or from the local agency's fund allocation.
    ''' </summary>
    Public ReadOnly Property BreakdownCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBreakdown, Function() FundSelector.SelectedFundID <> 0 AndAlso FundSelector.SelectedAgency IsNot Nothing AndAlso FundSelector.SelectedFiscalYear IsNot Nothing)
        End Get
    End Property

    Private Sub OnBreakdown(o As Object)
        FundBreakdownByGrant = New FundBreakdownByGrant(FundSelector.SelectedFundID, FundSelector.SelectedFiscalYear.ID, FundSelector.SelectedAgency.ID,
            FundSelector.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State) With {.FundName = FundSelector.SelectedFundName, .ShowPopup = True}
    End Sub

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        ' Navigates back with no payload.
                                        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
                                    End Sub)
        End Get
    End Property

#End Region

#Region "Subs"


    ''' <summary>
    ''' Load the Versions for the selected Fund and Year
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadVersions()
        ' IsPageLoading stays True until the background task finishes, including both the
        ' versions query and the grid query.
        IsPageLoading = True
        StartAsynchronousTasks(
            New Action() _
             {
                Sub()
                    ' Versions need only a fund and a fiscal year. The agency is checked
                    ' later, in PopulateAllocationGrid.
                    If FundSelector.SelectedFundID <> 0 AndAlso FundSelector.SelectedFiscalYear IsNot Nothing Then
                        ' Display text is the version number, a colon and the version's date
                        ' in the current culture's short format. For example, key 3 is shown
                        ' as "3: " followed by that date.
                        Versions = FundAllocation.GetVersions(FundSelector.SelectedFundID, FundSelector.SelectedFiscalYear.ID).ToDictionary(Function(o) o.Key, Function(o) o.Key.ToString() & ": " & o.Value.ToShortDateString())
                        If Versions.Any Then
                            ' The highest version number is selected by default. The field is
                            ' written directly rather than through SelectedVersion, so a
                            ' second grid load is not started. The grid is filled in this same
                            ' task.
                            m_SelectedVersion = Versions.Max(Function(o) o.Key)
                            RaisePropertyChanged("SelectedVersion")
                            PopulateAllocationGrid()
                        Else
                            ' With no versions, Versions is left as an empty dictionary rather
                            ' than Nothing, and the grid is cleared.
                            FundAllocationDetails = Nothing
                            Me.AuditDetails = Nothing
                            m_SelectedVersion = 0
                            RaisePropertyChanged("SelectedVersion")
                        End If
                    Else
                        ' Without a fund or fiscal year, both the version list and the grid
                        ' are cleared.
                        Versions = Nothing
                        FundAllocationDetails = Nothing
                        Me.AuditDetails = Nothing
                        m_SelectedVersion = 0
                        RaisePropertyChanged("SelectedVersion")
                    End If
                    IsPageLoading = False
                End Sub
             }
        )
    End Sub

    ''' <summary>
    ''' Load the selected Fund Class Allocations for a given Fund, Year and Version
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadFundAllocations()
        IsPageLoading = True
        StartAsynchronousTasks(
            New Action() _
             {
                Sub()
                    PopulateAllocationGrid()
                    IsPageLoading = False
                End Sub
             }
        )

    End Sub

    Private Sub PopulateAllocationGrid()
        ' A fund, an agency and a fiscal year must all be selected. Otherwise the grid and
        ' audit details are cleared.
        If FundSelector.SelectedFundID <> 0 AndAlso FundSelector.SelectedAgency IsNot Nothing AndAlso FundSelector.SelectedFiscalYear IsNot Nothing Then
            ' State agencies are queried by state agency ID. Every other agency type is
            ' queried by local agency ID.
            If FundSelector.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
                FundAllocationDetails = FundAllocationDetailSearchResult.GetFundAllocationDetailsByStateAgencyID(FundSelector.SelectedFundID, FundSelector.SelectedFiscalYear.ID, FundSelector.SelectedAgency.ID, SelectedVersion)
            Else
                FundAllocationDetails = FundAllocationDetailSearchResult.GetFundAllocationDetailsByLocalAgencyID(FundSelector.SelectedFundID, FundSelector.SelectedFiscalYear.ID, FundSelector.SelectedAgency.ID, SelectedVersion)
            End If
            If FundAllocationDetails.Any Then
                Dim firstItem As FundAllocationDetailSearchResult = FundAllocationDetails.First()
                ' Audit details come from the first row only. Audit values on the other rows
                ' are not shown.
                Me.AuditDetails = New AuditDetails() With {.CreatedDate = firstItem.CreatedDate, .CreatedByAppUserID = firstItem.CreatedByAppUserID, .LastModifiedDate = firstItem.LastModifiedDate, .LastModifiedByAppUserID = firstItem.LastModifiedByAppUserID}
            Else
                Me.AuditDetails = Nothing
            End If
        Else
            FundAllocationDetails = Nothing
            Me.AuditDetails = Nothing
        End If
    End Sub

#End Region

End Class
