' Wraps one LevelInfo chart-of-accounts entry for editing and exposes its fund, category and four
' level selections as bindable properties. Each selection setter writes straight into the wrapped
' LevelInfo and sets PageIsDirty, so the entity itself holds the edit state. The read-only name
' properties follow the entity's related objects and return an empty string when a relation is
' Nothing. The fund name is instead looked up in the fund list passed to the constructor. The two
' flag properties copy their values into the entity and raise both their own event and a property
' change.
Imports Tormevo.Model


Public Class ChartOfAccountHelperVM
    Inherits ViewModelBase
    Private m_LevelInfoVM As LevelInfo
    Public ReadOnly Property LevelInfoVM As LevelInfo
        Get
            Return m_LevelInfoVM
        End Get
    End Property
    ''' <summary>
    ''' Unlike the level ID setters, this one and SelectedExpenseRevenueCategoryID only mark the
    ''' page dirty and raise no PropertyChanged.
    ''' </summary>
    Public Property SelectedFundID As Integer
        Get
            Return m_LevelInfoVM.FundID
        End Get
        Set(value As Integer)
            m_LevelInfoVM.FundID = value
            Me.PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' The entity and fund list are stored before anything reads them. When levelInfo is Nothing,
    ''' the flag copy is skipped and both flags stay False. The copy goes through the public
    ''' setters, so it writes the same values back into the entity and raises each Clicked event and
    ''' PropertyChanged once.
    ''' </summary>
    Public Sub New(levelInfo As LevelInfo, Funds As IList(Of Fund))
        m_LevelInfoVM = levelInfo
        m_Funds = Funds
        If LevelInfoVM IsNot Nothing Then
            IsAvailableforOutSourcedAgency = LevelInfoVM.IsAvailableForOutsourcedAgency
            IsCurrentFFY = levelInfo.IsCurrentFFY
        End If
    End Sub

    ''' <summary>
    ''' This is separate from m_Funds: the constructor fills only the field, and RevenueFundName
    ''' reads the field, so setting this property does not change the fund name shown.
    ''' </summary>
    Public Property Funds As IList(Of Fund)

    Private Sub RaiseRefreshEvent()
        ' GetValueOrDefault turns a Nothing IsExpense into False, so an entry with no expense flag
        ' is reported as Revenue.
        If LevelInfoVM.IsExpense.GetValueOrDefault Then
            RaiseEvent RefreshErrorslist(ChartOfAccountType.Expense, LevelInfoVM.LevelInfoString)
        Else
            RaiseEvent RefreshErrorslist(ChartOfAccountType.Revenue, LevelInfoVM.LevelInfoString)
        End If

    End Sub
    Public Event RefreshErrorslist(chartofAccountType As ChartOfAccountType, levelInfoString As String)
#Region "Revenue Level1s and Level2s, Level3s"
    Private m_Funds As IList(Of Fund)
    Private m_SelectedRevenueLevel1 As Level1
    Private m_SelectedRevenueLevel2 As Level2
    Private m_SelectedRevenueLevel3 As Level3
    Private m_SelectedRevenueLevel4 As Level4

    Public Property RevenueLevel1s As List(Of Level1)
    Public Property RevenueLevel2s As List(Of Level2)
    Public Property RevenueLevel3s As List(Of Level3)
    Public Property RevenueLevel4s As List(Of Level4)
    Public Property ExpenseRevenueCategories As IList(Of Lookup.ExpenseRevenueCategory)
#End Region

    Public Event IsCurrentFFYClicked(clicked As Boolean)
    Public Event IsAvailableforOutSourcedAgencyClicked(clicked As Boolean)
    ''' <summary>
    ''' Each level ID setter follows the same order: write into LevelInfoVM, mark the page dirty,
    ''' then notify bindings. No change notice is raised for the matching name property.
    ''' </summary>
    Public Property SelectedRevenueLevel1ID As Integer?
        Get
            Return LevelInfoVM.Level1ID
        End Get
        Set(value As Integer?)
            LevelInfoVM.Level1ID = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel1ID")
        End Set
    End Property

    Public ReadOnly Property RevenueLevel1Name As String
        Get
            If LevelInfoVM.Level1 IsNot Nothing Then
                Return (LevelInfoVM.Level1).Name
            End If
            Return String.Empty
        End Get

    End Property

    Public ReadOnly Property RevenueLevel2Name As String
        Get
            If LevelInfoVM.Level2 IsNot Nothing Then
                Return (LevelInfoVM.Level2).Name
            End If
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property RevenueLevel3Name As String
        Get
            If LevelInfoVM.Level3 IsNot Nothing Then
                Return (LevelInfoVM.Level3).Name
            End If
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property RevenueLevel4Name As String
        Get
            If LevelInfoVM.Level4 IsNot Nothing Then
                Return (LevelInfoVM.Level4).Name
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' This is a linear search by FundID. When no fund has that ID, FirstOrDefault returns Nothing
    ''' and the name is an empty string; a Nothing fund list throws here.
    ''' </summary>
    Public ReadOnly Property RevenueFundName As String
        Get
            Dim fund As Fund = m_Funds.Where(Function(e) e.ID = LevelInfoVM.FundID).FirstOrDefault
            If fund IsNot Nothing Then
                Return fund.Name
            End If
            Return String.Empty
        End Get

    End Property
    Public ReadOnly Property ExpenseRevenueCategoryName As String
        Get
            If LevelInfoVM.ExpenseRevenueCategory IsNot Nothing Then
                Return (LevelInfoVM.ExpenseRevenueCategory).Name
            End If
            Return String.Empty
        End Get

    End Property

    Public Property SelectedRevenueLevel2ID As Integer?
        Get
            Return LevelInfoVM.Level2ID

        End Get
        Set(value As Integer?)
            LevelInfoVM.Level2ID = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel2ID")
        End Set
    End Property
    Public Property SelectedRevenueLevel3ID As Integer?
        Get
            Return LevelInfoVM.Level3ID
        End Get
        Set(value As Integer?)
            LevelInfoVM.Level3ID = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel3ID")
        End Set
    End Property
    Public Property SelectedRevenueLevel4ID As Integer?
        Get
            Return LevelInfoVM.Level4ID
        End Get
        Set(value As Integer?)
            LevelInfoVM.Level4ID = value
            Me.PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel4ID")
        End Set
    End Property

    Public Property SelectedExpenseRevenueCategoryID As Integer?
        Get
            Return LevelInfoVM.ExpenseRevenueCategoryID

        End Get
        Set(value As Integer?)
            LevelInfoVM.ExpenseRevenueCategoryID = value
            Me.PageIsDirty = True
        End Set
    End Property
    Private m_IsAvailableforOutSourcedAgency As Boolean
    ''' <summary>
    ''' The value is kept in its own field as well as in the entity, and PageIsDirty is not touched.
    ''' The Clicked event fires before PropertyChanged, so handlers already see the new value in
    ''' both places.
    ''' </summary>
    Public Property IsAvailableforOutSourcedAgency As Boolean
        Get
            Return m_IsAvailableforOutSourcedAgency
        End Get
        Set(value As Boolean)
            m_IsAvailableforOutSourcedAgency = value
            m_LevelInfoVM.IsAvailableForOutsourcedAgency = value
            RaiseEvent IsAvailableforOutSourcedAgencyClicked(value)
            RaisePropertyChanged("IsAvailableforOutSourcedAgency")
        End Set
    End Property
    Private m_IsCurrentFFY As Boolean
    ''' <summary>
    ''' This follows the same pattern: field and entity are updated, IsCurrentFFYClicked is raised,
    ''' then PropertyChanged, and PageIsDirty is left unchanged.
    ''' </summary>
    Public Property IsCurrentFFY As Boolean
        Get
            Return m_IsCurrentFFY
        End Get
        Set(value As Boolean)
            m_IsCurrentFFY = value
            m_LevelInfoVM.IsCurrentFFY = value
            RaiseEvent IsCurrentFFYClicked(value)
            RaisePropertyChanged("IsCurrentFFY")
        End Set
    End Property

End Class
