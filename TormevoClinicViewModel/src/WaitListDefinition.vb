' Backs the screen that defines a waiting list, a caseload restriction or a wait-list forecast
' component, and the constructor that runs fixes which of these it is. Each constructor sets
' exactly one of CriteriaForWaitList or CriteriaForCallList, and nearly every property reads and
' writes through whichever one is present, trying the wait list first. The constructor then loads
' or builds a WaitListCriteriaSetting, seeds the state, local agency and clinic pickers, and
' builds the estimate tree, in that order, because the last two steps read both the criteria and
' the setting. An edit marks the page dirty and revalidates the property it touched; a category,
' priority or high-risk edit also recomputes Estimated. Save validates, persists the data and
' navigates back through Cancel.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Framework
Imports System.ComponentModel
Imports System.Windows.Input

Public Class WaitListDefinition
    Inherits ViewModelBase
    ''' <summary>
    ''' Kept so that the configuration popup opened by SetWaitListConfiguration shares this page's
    ''' message box view model.
    ''' </summary>
    Dim m_MessageBoxVM As New MessageBoxVM

#Region "Private Properties"
    Private Const WaitListPageTitle As String = "Wait List Definition"
    Private Const CallListPageTitle As String = "Caseload Restriction Definition"
    ''' <summary>
    ''' Decides which criteria columns are visible and in what order, and feeds both the tree and
    ''' the participation estimate, so it must be set before InitializeTree runs.
    ''' </summary>
    Private Property CriteriaSetting As WaitListCriteriaSetting
    Private Property TreeDepth As Integer
    ''' <summary>
    ''' Set only in forecast-component mode; Name reads and writes through it, and Save links it to
    ''' the saved criteria.
    ''' </summary>
    Private Property ForecastComponentWaitList As ForecastComponentWaitList
    Private Property CriteriaForWaitList As WaitListCriteria
    Private Property CriteriaForCallList As CallListCriteria


#End Region
#Region "Constructors"
    Public Sub New()
        PageTitle = WaitListPageTitle
        CriteriaSetting = WaitListCriteriaSetting.GetCurrentWaitListCriteriaSetting()
        ' New criteria start active with no location, so InitializeStateControls falls back to the
        ' user's first state agency.
        CriteriaForWaitList = New WaitListCriteria With {.IsActive = True}
        InitializeStateControls()
        InitializeTree()
    End Sub

    Public Sub New(ByVal waitlistForecastComponent As ForecastComponentWaitList)
        PageTitle = WaitListPageTitle
        ' A criteria ID of zero means the component has no definition yet, so a fresh component of
        ' the wait-list forecast type replaces the passed one. The new criteria is flagged
        ' IsNoWaitList, which is what puts the page into forecast-component mode.
        If waitlistForecastComponent.WaitListCriteriaID = 0 Then
            CriteriaSetting = WaitListCriteriaSetting.GetCurrentWaitListCriteriaSetting()
            ForecastComponentWaitList = New ForecastComponentWaitList With {.ctForecastComponentTypeID = ForecastComponentTypeID.WaitList_FC}
            CriteriaForWaitList = New WaitListCriteria With {.IsActive = True, .IsNoWaitList = True}
            InitializeStateControls()
        Else
            ' An existing component brings its saved criteria, and that criteria's own setting ID
            ' is loaded rather than the current setting.
            ForecastComponentWaitList = waitlistForecastComponent
            CriteriaForWaitList = WaitListCriteria.GetWaitListCriteriaByID(ForecastComponentWaitList.WaitListCriteriaID)
            CriteriaSetting = WaitListCriteriaSetting.GetWaitListCriteriaSettingByID(CriteriaForWaitList.WaitListCriteriaSettingID)
            InitializeStateControls()
            InitializeAuditDetails(CriteriaForWaitList)
        End If
        InitializeTree()
    End Sub

    Public Sub New(ByVal waitListDefinition As WaitListCriteria)
        PageTitle = WaitListPageTitle
        ' Editing an existing definition reports the location controls to the view as disabled.
        StateControlIsEnabled = False
        CriteriaForWaitList = waitListDefinition
        CriteriaSetting = WaitListCriteriaSetting.GetWaitListCriteriaSettingByID(waitListDefinition.WaitListCriteriaSettingID)
        InitializeStateControls()
        InitializeAuditDetails(CriteriaForWaitList)
        InitializeTree()
    End Sub

    ''' <summary>
    ''' IsCallList is set first because the branches below and every later mode check read it. Call
    ''' lists use the fixed setting from GetCallListCriteriaSetting rather than a stored one.
    ''' </summary>
    Public Sub New(ByVal isCaseloadRestriction As Boolean)
        IsCallList = isCaseloadRestriction
        If IsCallList Then
            PageTitle = CallListPageTitle
            CriteriaSetting = GetCallListCriteriaSetting()
            CriteriaForCallList = New CallListCriteria With {.IsActive = True}
        Else
            PageTitle = WaitListPageTitle
            CriteriaSetting = WaitListCriteriaSetting.GetCurrentWaitListCriteriaSetting()
            CriteriaForWaitList = New WaitListCriteria With {.IsActive = True}
        End If

        InitializeStateControls()
        InitializeTree()
    End Sub
    ''' <summary>
    ''' Opens an existing caseload restriction; like the WaitListCriteria constructor it disables
    ''' the location controls and fills the audit details from the criteria.
    ''' </summary>
    Public Sub New(ByVal callListCriteria As CallListCriteria)
        PageTitle = CallListPageTitle
        IsCallList = True
        StateControlIsEnabled = False
        CriteriaForCallList = callListCriteria
        CriteriaSetting = GetCallListCriteriaSetting()
        InitializeStateControls()
        InitializeAuditDetails(CriteriaForCallList)
        InitializeTree()
    End Sub
#End Region
#Region "Public Properties"
    Public ReadOnly Property IsWaitList As Boolean
        Get
            Return Not IsCallList
        End Get
    End Property
    Public Property IsCallList As Boolean
        Get
            Return m_IsCallList
        End Get
        Private Set(value As Boolean)
            m_IsCallList = value
        End Set
    End Property
    Private m_IsCallList As Boolean

    ''' <summary>
    ''' True only for wait-list criteria flagged IsNoWaitList, which the forecast-component
    ''' constructor sets on new criteria; a call list always gives False.
    ''' </summary>
    Public ReadOnly Property IsWaitListForecastComponent As Boolean
        Get
            Return If(CriteriaForWaitList Is Nothing, False, CriteriaForWaitList.IsNoWaitList)
        End Get
    End Property
    Public ReadOnly Property IsCaseloadRestriction As Boolean
        Get
            Return IsCallList
        End Get
    End Property
    Public ReadOnly Property DetailsHeader As String
        Get
            Return If(IsWaitList, "Waiting List Details", "Caseload Restriction Details")
        End Get
    End Property
    Public Property StateControlIsEnabled As Boolean
        Get
            Return m_StateControlIsEnabled
        End Get
        Private Set(value As Boolean)
            m_StateControlIsEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Starts True, and only the WaitListCriteria and CallListCriteria constructors turn it off.
    ''' </summary>
    Private m_StateControlIsEnabled As Boolean = True

    Public Property AuditDetails As AuditDetails
        Get
            Return m_AuditDetails
        End Get
        Private Set(value As AuditDetails)
            m_AuditDetails = value
            RaisePropertyChanged("AuditDetails")
        End Set
    End Property
    Private m_AuditDetails As AuditDetails
    ''' <summary>
    ''' Has effect only in forecast-component mode: without a ForecastComponentWaitList the getter
    ''' returns Nothing and the setter drops the value, though it still validates and marks the page
    ''' dirty.
    ''' </summary>
    Public Property Name As String
        Get
            Return If(ForecastComponentWaitList Is Nothing, Nothing, ForecastComponentWaitList.Name)
        End Get
        Set(ByVal value As String)
            If ForecastComponentWaitList IsNot Nothing Then ForecastComponentWaitList.Name = value
            Validate("Name")
            RaisePropertyChanged("Name")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Forecast-component mode is tested first because such a page also has CriteriaForWaitList
    ''' set; an object with neither criteria gives an empty heading.
    ''' </summary>
    Public ReadOnly Property Heading As String
        Get

            If IsWaitListForecastComponent Then
                Return "Define Waiting List Forecast Component"
            ElseIf CriteriaForWaitList IsNot Nothing Then
                Return "Define Waiting List"
            ElseIf CriteriaForCallList IsNot Nothing Then
                Return CallListPageTitle
            End If

            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' The visibility flags mirror the active flags of CriteriaSetting; the call-list setting built
    ''' by GetCallListCriteriaSetting turns on category and age.
    ''' </summary>
    Public ReadOnly Property IsHighRiskVisible As Boolean
        Get
            Return CriteriaSetting.HighRiskActive
        End Get
    End Property

    Public ReadOnly Property IsAgeVisible As Boolean
        Get
            Return CriteriaSetting.AgeActive
        End Get
    End Property

    Public ReadOnly Property IsRiskScoreVisible As Boolean
        Get
            Return CriteriaSetting.RiskScoreActive
        End Get
    End Property

    Public ReadOnly Property IsPriorityVisible As Boolean
        Get
            Return CriteriaSetting.PriorityLevelActive
        End Get
    End Property

    Public ReadOnly Property IsCategoryVisible As Boolean
        Get
            Return CriteriaSetting.WICCategoryActive
        End Get
    End Property
    ''' <summary>
    ''' Only wait lists carry a high-risk flag, and an unset flag reads as False. Changing it
    ''' recomputes Estimated against the existing tree.
    ''' </summary>
    Public Property IsHighRisk As Boolean
        Get
            Return If(CriteriaForWaitList Is Nothing, False, CriteriaForWaitList.HighRisk.GetValueOrDefault())
        End Get
        Set(ByVal value As Boolean)
            If CriteriaForWaitList IsNot Nothing Then CriteriaForWaitList.HighRisk = value
            CalculateEstimatedValue()
            PageIsDirty = True
        End Set
    End Property
    Public Property Estimated As Integer
        Get
            Return m_Estimated
        End Get
        Private Set(value As Integer)
            m_Estimated = value
            RaisePropertyChanged("Estimated")
        End Set
    End Property
    Private m_Estimated As Integer

    ''' <summary>
    ''' The criteria stores a non-nullable date, so its default value stands for "no date": the
    ''' getter maps it to Nothing, and the setter stores Nothing as that default. With neither
    ''' criteria present, the getter also returns Nothing.
    ''' </summary>
    Public Property EffectiveDate As DateTime?
        Get
            Dim effectiveDateValue As DateTime
            If CriteriaForWaitList IsNot Nothing Then
                effectiveDateValue = CriteriaForWaitList.EffectiveDate
            ElseIf CriteriaForCallList IsNot Nothing Then
                effectiveDateValue = CriteriaForCallList.EffectiveDate
            End If
            Return If(effectiveDateValue <> Nothing, effectiveDateValue, CType(Nothing, DateTime?))
        End Get
        Set(ByVal value As DateTime?)
            If CriteriaForWaitList IsNot Nothing Then
                CriteriaForWaitList.EffectiveDate = value.GetValueOrDefault()
            ElseIf CriteriaForCallList IsNot Nothing Then
                CriteriaForCallList.EffectiveDate = value.GetValueOrDefault()
            End If
            PageIsDirty = True
            Validate("EffectiveDate")
            RaisePropertyChanged("EffectiveDate")
        End Set
    End Property

    ''' <summary>
    ''' Only wait lists have a risk score; without one the getter returns Nothing, and the setter
    ''' only marks the page dirty and validates.
    ''' </summary>
    Public Property RiskScore As Integer?
        Get
            Return If(CriteriaForWaitList Is Nothing, CType(Nothing, Integer?), CriteriaForWaitList.RiskScore)
        End Get
        Set(ByVal value As Integer?)
            If CriteriaForWaitList IsNot Nothing Then CriteriaForWaitList.RiskScore = value
            PageIsDirty = True
            Validate("RiskScore")
            RaisePropertyChanged("RiskScore")
        End Set
    End Property

    ''' <summary>
    ''' Year, Month and Day together form one age threshold, so each setter also revalidates Age,
    ''' because the combined value is checked against the selected category.
    ''' </summary>
    Public Property Year As Integer?
        Get
            If CriteriaForWaitList IsNot Nothing Then
                Return CriteriaForWaitList.AgeInYear
            ElseIf CriteriaForCallList IsNot Nothing Then
                Return CriteriaForCallList.AgeInYear
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            If CriteriaForWaitList IsNot Nothing Then
                CriteriaForWaitList.AgeInYear = value
            ElseIf CriteriaForCallList IsNot Nothing Then
                CriteriaForCallList.AgeInYear = value
            End If
            PageIsDirty = True
            Validate("Year")
            Validate("Age")
            RaisePropertyChanged("Year")
        End Set
    End Property


    Public Property Month As Integer?
        Get
            If CriteriaForWaitList IsNot Nothing Then
                Return CriteriaForWaitList.AgeInMonth
            ElseIf CriteriaForCallList IsNot Nothing Then
                Return CriteriaForCallList.AgeInMonth
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            If CriteriaForWaitList IsNot Nothing Then
                CriteriaForWaitList.AgeInMonth = value
            ElseIf CriteriaForCallList IsNot Nothing Then
                CriteriaForCallList.AgeInMonth = value
            End If
            PageIsDirty = True
            Validate("Month")
            Validate("Age")
            RaisePropertyChanged("Month")
        End Set
    End Property

    Public Property Day As Integer?
        Get
            If CriteriaForWaitList IsNot Nothing Then
                Return CriteriaForWaitList.AgeInDay
            ElseIf CriteriaForCallList IsNot Nothing Then
                Return CriteriaForCallList.AgeInDay
            End If
            Return Nothing

        End Get
        Set(ByVal value As Integer?)
            If CriteriaForWaitList IsNot Nothing Then
                CriteriaForWaitList.AgeInDay = value
            ElseIf CriteriaForCallList IsNot Nothing Then
                CriteriaForCallList.AgeInDay = value
            End If
            PageIsDirty = True
            Validate("Day")
            Validate("Age")
            RaisePropertyChanged("Day")
        End Set
    End Property

    ''' <summary>
    ''' Ordered by DisplayOrder from highest to lowest.
    ''' </summary>
    Public ReadOnly Property PriorityLevels As IEnumerable(Of PriorityLevel)
        Get
            Return Configuration.Current.PriorityLevels.OrderByDescending(Function(o) o.DisplayOrder)
        End Get
    End Property

    ''' <summary>
    ''' Changing the priority recomputes Estimated from the current tree.
    ''' </summary>
    Public Property SelectedPriorityLevelID As Integer?
        Get
            If CriteriaForWaitList IsNot Nothing Then
                Return CriteriaForWaitList.PriorityLevelID
            ElseIf CriteriaForCallList IsNot Nothing Then
                Return CriteriaForCallList.PriorityLevelID
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            If CriteriaForWaitList IsNot Nothing Then
                CriteriaForWaitList.PriorityLevelID = value
            ElseIf CriteriaForCallList IsNot Nothing Then
                CriteriaForCallList.PriorityLevelID = value
            End If
            CalculateEstimatedValue()
            PageIsDirty = True
            RaisePropertyChanged("SelectedPriorityLevel")
        End Set
    End Property
    ''' <summary>
    ''' Uses the same descending DisplayOrder as PriorityLevels.
    ''' </summary>
    Public ReadOnly Property WICCategories As IEnumerable(Of Model.Lookup.WICCategory)
        Get
            Return Configuration.Current.WICCategories.OrderByDescending(Function(o) o.DisplayOrder)
        End Get
    End Property
    ''' <summary>
    ''' For call lists, a category ID of zero or less reads as no selection.
    ''' </summary>
    Public Property SelectedWICCategoryID As Integer?
        Get
            If CriteriaForWaitList IsNot Nothing Then
                Return CriteriaForWaitList.WICCategoryID
            ElseIf CriteriaForCallList IsNot Nothing AndAlso CriteriaForCallList.WICCategoryID > 0 Then
                Return CType(CriteriaForCallList.WICCategoryID, Integer?)
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer?)
            ' A call list keeps its previous category when Nothing is passed, because only an
            ' actual value is written there. Age is always revalidated because its allowed range
            ' depends on the category; the category itself is required only for caseload
            ' restrictions.
            If CriteriaForWaitList IsNot Nothing Then
                CriteriaForWaitList.WICCategoryID = value
            ElseIf CriteriaForCallList IsNot Nothing And value.HasValue Then
                CriteriaForCallList.WICCategoryID = value.Value
            End If
            CalculateEstimatedValue()
            PageIsDirty = True
            If IsCaseloadRestriction Then
                Validate("SelectedWICCategory")
            End If

            Validate("Age")
            RaisePropertyChanged("SelectedWICCategory")
        End Set
    End Property
    ''' <summary>
    ''' Each column number is the criterion's configured priority plus one; for example, AgePriority
    ''' 2 gives column 3. An inactive criterion, or one with no priority, falls back to 6. The
    ''' call-list setting therefore puts category in column 2 and age in column 3.
    ''' </summary>
    Public ReadOnly Property CategoryColumnNumber As Integer
        Get
            Return If(CriteriaSetting.WICCategoryActive And CriteriaSetting.WICCategoryPriority.HasValue, CriteriaSetting.WICCategoryPriority.Value + 1, 6)
        End Get
    End Property
    Public ReadOnly Property PriorityColumnNumber As Integer
        Get
            Return If(CriteriaSetting.PriorityLevelActive And CriteriaSetting.PriorityLevelPriority.HasValue, CriteriaSetting.PriorityLevelPriority.Value + 1, 6)
        End Get
    End Property
    Public ReadOnly Property HighRiskColumnNumber As Integer
        Get
            Return If(CriteriaSetting.HighRiskActive And CriteriaSetting.HighRiskPriority.HasValue, CriteriaSetting.HighRiskPriority.Value + 1, 6)
        End Get
    End Property
    Public ReadOnly Property RiskScoreColumnNumber As Integer
        Get
            Return If(CriteriaSetting.RiskScoreActive And CriteriaSetting.RiskScorePriority.HasValue, CriteriaSetting.RiskScorePriority.Value + 1, 6)
        End Get
    End Property
    Public ReadOnly Property AgeColumnNumber As Integer
        Get
            Return If(CriteriaSetting.AgeActive And CriteriaSetting.AgePriority.HasValue, CriteriaSetting.AgePriority.Value + 1, 6)
        End Get
    End Property
    ''' <summary>
    ''' Replaced each time SetWaitListConfiguration opens the popup.
    ''' </summary>
    Public Property WaitListConfigurationVM As WaitListConfiguration
        Get
            Return m_WaitListConfigurationVM
        End Get
        Private Set(ByVal value As WaitListConfiguration)
            m_WaitListConfigurationVM = value
            RaisePropertyChanged("WaitListConfigurationVM")
        End Set
    End Property
    Private m_WaitListConfigurationVM As WaitListConfiguration

    ''' <summary>
    ''' Filled by the SelectedLocalAgencyID setter from the logged-in user's clinics under that
    ''' agency; Nothing when no agency is selected.
    ''' </summary>
    Public Property Clinics As IEnumerable(Of Model.Clinic)
        Get
            Return m_Clinics
        End Get
        Private Set(ByVal value As IEnumerable(Of Model.Clinic))
            m_Clinics = value
            RaisePropertyChanged("Clinics")
        End Set
    End Property
    Private m_Clinics As IEnumerable(Of Model.Clinic)

    ''' <summary>
    ''' When the clinic level is checked, choosing a clinic writes it as the only location on the
    ''' criteria.
    ''' </summary>
    Public Property SelectedClinicID As Integer?
        Get
            Return m_SelectedClinicID
        End Get
        Set(ByVal value As Integer?)
            m_SelectedClinicID = value
            If ClinicChecked Then
                SetLocation(Nothing, Nothing, value)
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property
    Private m_SelectedClinicID As Integer?

    Public Property LocalAgencies As IEnumerable(Of LocalAgency)
        Get
            Return m_LocalAgencies
        End Get
        Private Set(ByVal value As IEnumerable(Of LocalAgency))
            m_LocalAgencies = value
            RaisePropertyChanged("LocalAgencies")
        End Set
    End Property
    Dim m_LocalAgencies As IEnumerable(Of LocalAgency)

    ''' <summary>
    ''' Cascades downwards: the chosen agency becomes the location if its level is checked, then the
    ''' clinic is cleared and the clinic list is rebuilt. Clearing the clinic runs its setter, so
    ''' with the clinic level checked, the stored location becomes empty.
    ''' </summary>
    Public Property SelectedLocalAgencyID As Integer?
        Get
            Return m_SelectedLocalAgencyID
        End Get
        Set(ByVal value As Integer?)
            m_SelectedLocalAgencyID = value
            If LocalAgencyChecked Then
                SetLocation(Nothing, value, Nothing)
            End If
            SelectedClinicID = Nothing
            Clinics = If(value.HasValue, AppUser.LoggedInUser.Clinics.Where(Function(e) e.LocalAgencyID = value.Value), Nothing)
            PageIsDirty = True
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property
    Private m_SelectedLocalAgencyID As Integer?

    ''' <summary>
    ''' Top of the cascade: setting a state clears the local agency, which in turn clears the
    ''' clinic, and rebuilds the local agency list from the user's agencies in that state. Code that
    ''' sets several levels must go state, then local agency, then clinic, as
    ''' InitializeStateControls does.
    ''' </summary>
    Public Property SelectedStateAgencyID As Integer?
        Get
            Return m_SelectedStateAgencyID
        End Get
        Set(ByVal value As Integer?)
            m_SelectedStateAgencyID = value
            If StateChecked Then
                SetLocation(value, Nothing, Nothing)
            End If
            SelectedLocalAgencyID = Nothing
            LocalAgencies = If(value.HasValue, AppUser.LoggedInUser.LocalAgencies.Where(Function(o) o.StateAgencyID = value.Value), Nothing)
            PageIsDirty = True
            RaisePropertyChanged("SelectedStateAgency")
        End Set
    End Property
    Private m_SelectedStateAgencyID As Integer?


    ''' <summary>
    ''' Returns every state agency of the logged-in user, unfiltered.
    ''' </summary>
    Public ReadOnly Property StateAgencies As IEnumerable(Of StateAgency)
        Get
            Return AppUser.LoggedInUser.StateAgencies
        End Get
    End Property


    ''' <summary>
    ''' The three checked flags choose which level is stored. Turning one on writes that level's
    ''' current selection through SetLocation, which clears the other two levels on the criteria;
    ''' turning one off writes nothing.
    ''' </summary>
    Public Property StateChecked As Boolean
        Get
            Return m_StateChecked
        End Get
        Set(ByVal value As Boolean)
            m_StateChecked = value
            PageIsDirty = True
            If value Then
                SetLocation(SelectedStateAgencyID, Nothing, Nothing)
            End If
            RaisePropertyChanged("StateChecked")
        End Set
    End Property
    Private m_StateChecked As Boolean


    Public Property LocalAgencyChecked As Boolean
        Get
            Return m_LocalAgencyChecked
        End Get
        Set(ByVal value As Boolean)
            m_LocalAgencyChecked = value
            PageIsDirty = True
            If value Then
                SetLocation(Nothing, SelectedLocalAgencyID, Nothing)
            End If
            RaisePropertyChanged("LocalAgencyChecked")
        End Set
    End Property
    Private m_LocalAgencyChecked As Boolean


    Public Property ClinicChecked As Boolean
        Get
            Return m_ClinicChecked
        End Get
        Set(ByVal value As Boolean)
            m_ClinicChecked = value
            PageIsDirty = True
            If value Then
                SetLocation(Nothing, Nothing, SelectedClinicID)
            End If
            RaisePropertyChanged("ClinicChecked")
        End Set
    End Property
    Private m_ClinicChecked As Boolean

    ''' <summary>
    ''' Replaced as a whole by InitializeTree; CalculateEstimatedValue reads the wrapped nodes back
    ''' out of it.
    ''' </summary>
    Public Property TreeNodes As IEnumerable(Of TreeNode)
        Get
            Return m_TreeNodes
        End Get
        Private Set(ByVal value As IEnumerable(Of TreeNode))
            m_TreeNodes = value
            RaisePropertyChanged("TreeNodes")
        End Set
    End Property
    Private m_TreeNodes As IEnumerable(Of TreeNode)

    'Tree Node
    Public Class TreeNode
        Inherits ViewModelBase
#Region "Constructor"
        ''' <summary>
        ''' Wraps one WaitListCriteriaNode so the tree view can bind to its priority level and
        ''' participation count.
        ''' </summary>
        Public Sub New(ByVal node As WaitListCriteriaNode)
            Me.WaitListNode = node
        End Sub
#End Region

#Region "Public Properties"

        Friend Property WaitListNode As WaitListCriteriaNode
            Get
                Return m_WaitListNode
            End Get
            Private Set(ByVal value As WaitListCriteriaNode)
                m_WaitListNode = value
            End Set
        End Property
        Private m_WaitListNode As WaitListCriteriaNode
        ''' <summary>
        ''' Expanding or collapsing raises a Children change so the view re-reads the child list.
        ''' </summary>
        Public Property IsExpanded As Boolean
            Get
                Return m_IsExpanded
            End Get
            Set(value As Boolean)
                m_IsExpanded = value
                RaisePropertyChanged("Children")
            End Set
        End Property
        Private m_IsExpanded As Boolean

        Public ReadOnly Property Children As IEnumerable(Of WaitListDefinition.TreeNode)
            Get
                ' Builds new wrappers around the node's children on every read.
                Return WaitListNode.Children.Select(Function(o) New WaitListDefinition.TreeNode(o))
            End Get
        End Property

        Public ReadOnly Property PriorityLevel As String
            Get
                Return WaitListNode.PriorityLevel
            End Get
        End Property

        Public ReadOnly Property Value As Integer
            Get
                Return WaitListNode.ParticipationCount
            End Get
        End Property
#End Region
    End Class

#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Seeds the location pickers from the criteria's stored level, with state taking precedence
    ''' over local agency, and local agency over clinic. For the lower levels, the parents are
    ''' looked up among the logged-in user's own agencies and clinics and set top-down, because each
    ''' setter clears the levels below it. These assignments run the public setters, so they also
    ''' mark the page dirty.
    ''' </summary>
    Private Sub InitializeStateControls()
        Dim userStateAgencies = AppUser.LoggedInUser.StateAgencies
        Dim userLocalAgencies = AppUser.LoggedInUser.LocalAgencies
        Dim userClinics = AppUser.LoggedInUser.Clinics

        If CriteriaForWaitList IsNot Nothing Then
            If CriteriaForWaitList.StateAgencyID.HasValue Then
                ' When the stored state is not among the user's agencies, SingleOrDefault on the
                ' ID gives 0, not Nothing.
                SelectedStateAgencyID = userStateAgencies.Where(Function(o) o.ID = CriteriaForWaitList.StateAgencyID.Value).Select(Function(o) o.ID).SingleOrDefault()
                ' The flag is set after the IDs: while every flag is still off, the ID setters
                ' write nothing, and turning the flag on writes the final selection once.
                StateChecked = True
            ElseIf CriteriaForWaitList.LocalAgencyID.HasValue Then
                Dim matchedLocalAgency = userLocalAgencies.Where(Function(o) o.ID = CriteriaForWaitList.LocalAgencyID.Value).SingleOrDefault()
                If matchedLocalAgency IsNot Nothing Then
                    SelectedStateAgencyID = userStateAgencies.Where(Function(o) o.ID = matchedLocalAgency.StateAgencyID).Select(Function(o) o.ID).SingleOrDefault()
                    SelectedLocalAgencyID = matchedLocalAgency.ID
                End If
                ' The level is checked even when no matching agency was found. SetLocation then
                ' stores an empty agency, and the empty selection fails Location validation on
                ' save.
                LocalAgencyChecked = True
            ElseIf CriteriaForWaitList.ClinicID.HasValue Then
                Dim matchedClinic = userClinics.Where(Function(o) o.ID = CriteriaForWaitList.ClinicID.Value).SingleOrDefault()
                If matchedClinic IsNot Nothing Then
                    Dim matchedLocalAgency = userLocalAgencies.Where(Function(o) o.ID = matchedClinic.LocalAgencyID).SingleOrDefault()
                    If matchedLocalAgency IsNot Nothing Then
                        SelectedStateAgencyID = userStateAgencies.Where(Function(o) o.ID = matchedLocalAgency.StateAgencyID).Select(Function(o) o.ID).SingleOrDefault()
                        SelectedLocalAgencyID = matchedLocalAgency.ID
                    End If
                    ' Set last, because the local agency setter above would otherwise clear it.
                    SelectedClinicID = matchedClinic.ID
                End If
                ClinicChecked = True
            End If
        ElseIf CriteriaForCallList IsNot Nothing Then
            If CriteriaForCallList.StateAgencyID.HasValue Then
                SelectedStateAgencyID = userStateAgencies.Where(Function(o) o.ID = CriteriaForCallList.StateAgencyID.Value).Select(Function(o) o.ID).SingleOrDefault()
                StateChecked = True
            ElseIf CriteriaForCallList.LocalAgencyID.HasValue Then
                Dim matchedLocalAgency = userLocalAgencies.Where(Function(o) o.ID = CriteriaForCallList.LocalAgencyID.Value).SingleOrDefault()
                If matchedLocalAgency IsNot Nothing Then
                    SelectedStateAgencyID = userStateAgencies.Where(Function(o) o.ID = matchedLocalAgency.StateAgencyID).Select(Function(o) o.ID).SingleOrDefault()
                    SelectedLocalAgencyID = matchedLocalAgency.ID
                End If
                LocalAgencyChecked = True
            ElseIf CriteriaForCallList.ClinicID.HasValue Then
                Dim matchedClinic = userClinics.Where(Function(o) o.ID = CriteriaForCallList.ClinicID.Value).SingleOrDefault()
                If matchedClinic IsNot Nothing Then
                    Dim matchedLocalAgency = userLocalAgencies.Where(Function(o) o.ID = matchedClinic.LocalAgencyID).SingleOrDefault()
                    If matchedLocalAgency IsNot Nothing Then
                        SelectedStateAgencyID = userStateAgencies.Where(Function(o) o.ID = matchedLocalAgency.StateAgencyID).Select(Function(o) o.ID).SingleOrDefault()
                        SelectedLocalAgencyID = matchedLocalAgency.ID
                    End If
                    SelectedClinicID = matchedClinic.ID
                End If
                ClinicChecked = True
            End If
        End If

        ' With no stored location, the page defaults to state level with the user's first state
        ' agency; if that list is empty, FirstOrDefault gives 0.
        If Not SelectedStateAgencyID.HasValue AndAlso Not LocalAgencyChecked AndAlso Not ClinicChecked Then
            SelectedStateAgencyID = StateAgencies.Select(Function(o) o.ID).FirstOrDefault()
            StateChecked = True
        End If
    End Sub
    ''' <summary>
    ''' Copies the creator and last-modifier fields from any saved model, so both wait-list and
    ''' call-list criteria can fill the audit panel.
    ''' </summary>
    Private Sub InitializeAuditDetails(ByVal model As ModelBase)
        AuditDetails = New AuditDetails() With {.CreatedByUser = model.CreatedBy, .CreatedDate = model.CreatedDate, .LastModifiedByUser = model.LastModifiedBy, .LastModifiedDate = model.LastModifiedDate}
    End Sub

    ''' <summary>
    ''' Call lists have no stored setting; this fixed one makes category the first priority and age
    ''' the second.
    ''' </summary>
    Private Function GetCallListCriteriaSetting() As WaitListCriteriaSetting
        Return New WaitListCriteriaSetting With {.WICCategoryActive = True, .WICCategoryPriority = 1, .AgeActive = True, .AgePriority = 2}
    End Function
    ''' <summary>
    ''' Called when the configuration popup reports a change. On the asynchronous runner, with
    ''' IsPageLoading on, it reloads the setting by the wait-list criteria's setting ID, notifies
    ''' every visibility flag and column number, and rebuilds the tree. It reads
    ''' CriteriaForWaitList, so it serves wait lists only.
    ''' </summary>
    Private Sub RefreshCriteriaSetting()
        IsPageLoading = True
        StartAsynchronousTasks(
                Sub()
                    CriteriaSetting = WaitListCriteriaSetting.GetWaitListCriteriaSettingByID(CriteriaForWaitList.WaitListCriteriaSettingID)
                    RaisePropertyChanged("IsPriorityVisible",
                                         "IsCategoryVisible",
                                         "IsHighRiskVisible",
                                         "IsAgeVisible",
                                         "IsRiskScoreVisible",
                                         "PriorityColumnNumber",
                                         "CategoryColumnNumber",
                                         "HighRiskColumnNumber",
                                         "RiskScoreColumnNumber",
                                         "AgeColumnNumber")
                    InitializeTree()
                    IsPageLoading = False
                End Sub
           )
    End Sub

    ''' <summary>
    ''' Wraps whichever criteria is present, wait list first. When neither is set it returns
    ''' Nothing, which makes InitializeTree and CalculateEstimatedValue do nothing.
    ''' </summary>
    Private Function GetWaitOrCallListCriteria() As WaitOrCallListCriteria
        If CriteriaForWaitList IsNot Nothing Then
            Return New WaitOrCallListCriteria(CriteriaForWaitList)
        ElseIf CriteriaForCallList IsNot Nothing Then
            Return New WaitOrCallListCriteria(CriteriaForCallList)
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Builds the root nodes from the criteria and setting, wraps them for the view, and computes
    ''' Estimated from those same nodes.
    ''' </summary>
    Private Sub InitializeTree()
        Dim waitListCriteria = GetWaitOrCallListCriteria()
        If waitListCriteria IsNot Nothing Then
            Dim rootNodes = WaitListCriteriaNode.CreateWaitListTree(waitListCriteria, CriteriaSetting)
            TreeNodes = rootNodes.Select(Function(o) New TreeNode(o))
            Estimated = WaitListCriteriaNode.CalculateParticipationCount(rootNodes, waitListCriteria, CriteriaSetting)
        End If
    End Sub
    ''' <summary>
    ''' Recounts Estimated without rebuilding the tree by reusing the nodes held in TreeNodes, so it
    ''' relies on InitializeTree having filled TreeNodes.
    ''' </summary>
    Private Sub CalculateEstimatedValue()
        Dim waitListCriteria = GetWaitOrCallListCriteria()
        If waitListCriteria IsNot Nothing Then
            Estimated = WaitListCriteriaNode.CalculateParticipationCount(TreeNodes.Select(Function(o) o.WaitListNode).ToList(), waitListCriteria, CriteriaSetting)
        End If
    End Sub

    ''' <summary>
    ''' Writes all three location fields at once. Every caller passes a value for one level and
    ''' Nothing for the other two, so the criteria holds at most one level.
    ''' </summary>
    Private Sub SetLocation(ByVal stateAgencyID As Integer?, ByVal localAgencyID As Integer?, ByVal clinicID As Integer?)
        If CriteriaForWaitList IsNot Nothing Then
            CriteriaForWaitList.StateAgencyID = stateAgencyID
            CriteriaForWaitList.LocalAgencyID = localAgencyID
            CriteriaForWaitList.ClinicID = clinicID
        ElseIf CriteriaForCallList IsNot Nothing Then
            CriteriaForCallList.StateAgencyID = stateAgencyID
            CriteriaForCallList.LocalAgencyID = localAgencyID
            CriteriaForCallList.ClinicID = clinicID
        End If
    End Sub
    Private Sub Save()
        ' Errors are cleared before the pre-save pass so that only current problems decide
        ' IsValid.
        ClearAllValidationErrors()
        Me.CheckPreSaveValidation()
        If IsValid Then
            If IsWaitList Then
                ' The wait list is stamped with the setting currently on the page, which the
                ' configuration popup may have changed.
                CriteriaForWaitList.WaitListCriteriaSettingID = CriteriaSetting.ID
                CriteriaForWaitList.IsNoWaitList = IsWaitListForecastComponent
                CriteriaForWaitList.Save()
                PostStatusMessage(
                    StringTable.CaseLoad.WaitList.InformationalMessages.SaveSuccess
                )
                ' The criteria is saved before the forecast component so that the component can
                ' take the criteria's ID as it stands after that save.
                If IsWaitListForecastComponent Then
                    ForecastComponentWaitList.WaitListCriteriaID = CriteriaForWaitList.ID
                    ForecastComponentWaitList.Save()
                End If
            Else
                CriteriaForCallList.Save()
                PostStatusMessage(
                    StringTable.CaseLoad.CallList.InformationalMessages.CallListCriteriaSaveSuccess
                )
            End If
            PageIsDirty = False
            Cancel()
        Else
            ' On failure the page stays open and the error summary is shown.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub
    ''' <summary>
    ''' Navigates back by publishing the page to return to: a fresh BuildForecastModel for the
    ''' parent's forecast model when opened from one; otherwise the management list for call lists
    ''' or wait lists; or Nothing when there is no criteria.
    ''' </summary>
    Private Sub Cancel()
        If ParentVM IsNot Nothing AndAlso TypeOf (ParentVM) Is BuildForecastModel Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New BuildForecastModel(CType(ParentVM, BuildForecastModel).ForecastModel.ID))
        ElseIf CriteriaForCallList IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New WaitListManagement(WaitListManagement.WaitListType.CaseloadRestriction))
        ElseIf CriteriaForWaitList IsNot Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(New WaitListManagement(WaitListManagement.WaitListType.WaitingList))
        Else
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tree and estimate on the asynchronous runner; RefreshCommand allows this only
    ''' when there are no unsaved edits and the page is writable.
    ''' </summary>
    Private Sub Refresh()
        IsPageLoading = True
        StartAsynchronousTasks(
                Sub()
                    InitializeTree()
                    IsPageLoading = False
                End Sub
            )
    End Sub

    Private Sub SetWaitListConfiguration(ByVal Obj As Object)
        ' Opens the popup for the current setting, or an empty configuration when there is none,
        ' sharing this page's message box and read-only state. Each call attaches a handler so
        ' that a configuration change runs RefreshCriteriaSetting.
        WaitListConfigurationVM = If(CriteriaSetting IsNot Nothing, New WaitListConfiguration(CriteriaSetting.ID, CriteriaForWaitList), New WaitListConfiguration)
        MessageBoxVM = m_MessageBoxVM
        WaitListConfigurationVM.MessageBoxVM = MessageBoxVM
        WaitListConfigurationVM.PageIsReadOnly = PageIsReadOnly
        WaitListConfigurationVM.ShowPopup = True
        AddHandler WaitListConfigurationVM.OnWaitListConfigurationChanged, AddressOf RefreshCriteriaSetting

    End Sub

    Private Sub OnPageLoad(ByVal e As Object)
        ' IsCaseloadRestriction returns IsCallList, so the mode stays the same and only the title
        ' is reapplied.
        IsCallList = IsCaseloadRestriction
        If IsCallList Then
            PageTitle = CallListPageTitle
        Else
            PageTitle = WaitListPageTitle
        End If
    End Sub
#End Region
#Region "ICommands"

    ''' <summary>
    ''' Each command getter returns a new RelayCommand on every read.
    ''' </summary>
    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Save, Function(a) PageIsDirty And Not PageIsReadOnly And CriteriaSetting IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

    Public ReadOnly Property RefreshCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Refresh, Function(a) Not PageIsDirty AndAlso Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property WaitListConfigurationCommand As ICommand
        Get
            ' The condition reduces to: a setting exists, or the page is not read-only.
            Return New RelayCommand(AddressOf SetWaitListConfiguration, Function(a) (CriteriaSetting IsNot Nothing OrElse CriteriaSetting Is Nothing AndAlso Not PageIsReadOnly))
        End Get
    End Property

#End Region
#Region "Validation Methods"

    ''' <summary>
    ''' Runs before saving and validates each property the base does not already report as
    ''' validated, so fields the user never touched still get checked. Location is validated only
    ''' here, because no setter validates it.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("EffectiveDate") Then
            Validate("EffectiveDate")
        End If
        If Not HasBeenValidated("Name") Then
            Validate("Name")
        End If
        If Not HasBeenValidated("Location") Then
            Validate("Location")
        End If
        If Not HasBeenValidated("SelectedWICCategory") Then
            Validate("SelectedWICCategory")
        End If
        If Not HasBeenValidated("Year") Then
            Validate("Year")
        End If
        If Not HasBeenValidated("Month") Then
            Validate("Month")
        End If
        If Not HasBeenValidated("Day") Then
            Validate("Day")
        End If
        If Not HasBeenValidated("Age") Then
            Validate("Age")
        End If
        If Not HasBeenValidated("RiskScore") Then
            Validate("RiskScore")
        End If
    End Sub
    Private Sub Validate(ByVal propertyName As String)
        ' Clearing the property's existing errors first means each run replaces earlier results
        ' rather than adding to them.
        ClearValidationErrors(propertyName)

        Select Case propertyName
            Case "EffectiveDate"
                ' A date is required, may not be before today, and must not repeat an existing
                ' definition for the same state, local agency, clinic and date; the repeat check
                ' goes to the call-list or wait-list model according to the mode.
                If Not EffectiveDate.HasValue Then
                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.NoEffectiveDate, ViewModel.MessageType.Erratum)
                ElseIf EffectiveDate.Value < TormevoDate.Today.Date Then
                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.InvalidEffectiveDate, ViewModel.MessageType.Erratum)
                Else
                    If IsCallList Then
                        If CallListCriteria.CallListCriteriaRepeated(SelectedStateAgencyID, SelectedLocalAgencyID, SelectedClinicID, EffectiveDate.Value, IsWaitListForecastComponent) Then
                            AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.CallListRepeated, ViewModel.MessageType.Erratum)
                        End If
                    Else
                        If WaitListCriteria.WaitListCriteriaRepeated(SelectedStateAgencyID, SelectedLocalAgencyID, SelectedClinicID, EffectiveDate.Value, IsWaitListForecastComponent) Then
                            AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.WaitListRepeated, ViewModel.MessageType.Erratum)
                        End If
                    End If


                End If

            Case "Name"
                ' A name is required only in forecast-component mode.
                If IsWaitListForecastComponent And String.IsNullOrWhiteSpace(Name) Then
                    AddValidationError(propertyName, StringTable.Finance.ForecastComponents.ValidationMessages.ForecastComponentNamecannotbeNull, ViewModel.MessageType.Erratum)
                End If
            Case "Location"
                ' And binds tighter than Or, so this reads as three pairs: a checked level with an
                ' empty selection fails. A level that is not checked is never reported.
                If StateChecked And Not SelectedStateAgencyID.HasValue Or
                LocalAgencyChecked And Not SelectedLocalAgencyID.HasValue Or
                    ClinicChecked And Not SelectedClinicID.HasValue Then
                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.LocationRequired, ViewModel.MessageType.Erratum)
                End If

            Case "SelectedWICCategory"
                If IsCallList And Not SelectedWICCategoryID.HasValue Then
                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.CategoryNotSelected, ViewModel.MessageType.Erratum)
                End If

            ' The age parts are range-checked only when age is visible: years 0 to 65, months 0 to
            ' 11 and days 0 to 31, with an empty part always allowed.
            Case "Year"
                If IsAgeVisible Then
                    If Year.HasValue AndAlso (Year.Value > 65 Or
                    Year.Value < 0) Then
                        AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.YearOutOfRange, ViewModel.MessageType.Erratum)
                    End If
                End If
            Case "Month"
                If IsAgeVisible Then
                    If Month.HasValue AndAlso (Month.Value > 11 Or
                    Month.Value < 0) Then
                        AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.MonthOutOfRange, ViewModel.MessageType.Erratum)
                    End If
                End If
            Case "Day"
                If IsAgeVisible Then
                    If Day.HasValue AndAlso (Day.Value > 31 Or
                    Day.Value < 0) Then
                        AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.DayOutOfRange, ViewModel.MessageType.Erratum)
                    End If
                End If

            Case "Age"
                If IsAgeVisible Then
                    ' Checked only when a category is chosen and at least one age part is set; any
                    ' missing part counts as 0.
                    If SelectedWICCategoryID.HasValue And (Year.HasValue Or Month.HasValue Or Day.HasValue) Then
                        ' Packs the age so that it compares in order: years times 10000, plus
                        ' months times 100, plus days. For example, 2 years, 3 months and 15 days
                        ' gives 20315. Within the part ranges above, no part spills into the next.
                        Dim WaitListAgeValue As Integer = (Year.GetValueOrDefault * 10000) + (Month.GetValueOrDefault * 100) + Day.GetValueOrDefault
                        Select Case SelectedWICCategoryID.Value
                            Case WICCategoryID.Infant
                                ' Infants must be under one year: 0 years, 11 months and 30 days
                                ' gives 1130 and passes, while exactly 1 year gives 10000 and
                                ' fails.
                                If WaitListAgeValue >= 10000 Then
                                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.InfantAgeOfRange, ViewModel.MessageType.Erratum)
                                End If
                            Case WICCategoryID.Child
                                ' Children must be from exactly one year to exactly five years:
                                ' 50000 passes, but 5 years and 1 month gives 50100 and fails.
                                If WaitListAgeValue < 10000 Or WaitListAgeValue > 50000 Then
                                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.ChildAgeOutOfRange, ViewModel.MessageType.Erratum)
                                End If

                            Case Else
                                ' Every other category must be from 8 years to 65 years, so the
                                ' packed value must be 80000 through 650000.
                                If WaitListAgeValue < 80000 Or WaitListAgeValue > 650000 Then
                                    AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.WomanAgeOutOfRange, ViewModel.MessageType.Erratum)
                                End If
                        End Select
                    End If
                End If
            Case "RiskScore"
                ' The risk score is checked only when it is visible; an empty score passes, and a
                ' set score must be 0 to 10000.
                If IsRiskScoreVisible Then
                    If RiskScore.HasValue Then
                        If RiskScore.Value < 0 Or RiskScore.Value > 10000 Then
                            AddValidationError(propertyName, StringTable.CaseLoad.WaitList.ValidationErrorMessages.RiskScoreOutOfRange, ViewModel.MessageType.Erratum)
                        End If
                    End If
                End If
        End Select
    End Sub

#End Region


End Class
