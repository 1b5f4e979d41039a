' Defines a payload-less event and the row view model for a mass peer group evaluation. The row
' holds a vendor's identity, its current, suggested and next-best peer groups, and nullable sales
' totals for three-, six- and twelve-month windows. Turning on Selected, SelectedSuggested or
' SelectedNextBest publishes the event through the shared event aggregator, so subscribers learn
' that some row changed but not which. SelectedSuggested and SelectedNextBest form an exclusive
' pair. Only the selection and enable flags raise PropertyChanged; other setters store silently,
' so bound views miss their later changes.
Imports System.Windows.Media
Imports Microsoft.Practices.Composite.Presentation


''' <summary>
''' Typed with Object, but every publisher here passes Nothing, so handlers must read item state
''' themselves rather than rely on the payload.
''' </summary>
Public Class MassPeerGroupEvalItemSelectedPeerGroupRecordEvent : Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)

End Class


Public Class MassPeerGroupEvalItem
    Inherits ViewModelBase
    Implements INotShowVendorHeader


#Region "Fields and properties"

#Region "fields"

    Private m_VendorID As Integer

    Public Property VendorID As Integer
        Get
            Return m_VendorID
        End Get
        Set(ByVal value As Integer)
            m_VendorID = value
        End Set
    End Property
    Private m_WICID As String

    Public Property WICID As String
        Get
            Return m_WICID
        End Get
        Set(ByVal value As String)
            m_WICID = value
        End Set
    End Property
    Private m_VendorOperationID As Integer

    Public Property VendorOperationID As Integer
        Get
            Return m_VendorOperationID
        End Get
        Set(ByVal value As Integer)
            m_VendorOperationID = value
        End Set
    End Property
    Private m_VendorName As String

    Public Property VendorName As String
        Get
            Return m_VendorName
        End Get
        Set(ByVal value As String)
            m_VendorName = value
        End Set

    End Property
    Private m_CurrentPeerGroupID As Integer

    Public Property CurrentPeerGroupID As Integer
        Get
            Return m_CurrentPeerGroupID
        End Get
        Set(ByVal value As Integer)
            m_CurrentPeerGroupID = value
        End Set
    End Property
    Private m_CurrentPeerGroupName As String

    Public Property CurrentPeerGroupName As String
        Get
            Return m_CurrentPeerGroupName
        End Get
        Set(ByVal value As String)
            m_CurrentPeerGroupName = value
        End Set
    End Property

    ''' <summary>
    ''' Stored apart from ParentOrOwner below; the two are independent values, and writing one
    ''' leaves the other unchanged.
    ''' </summary>
    Private m_ParentOwner As String
    Public Property ParentOwner As String
        Get
            Return m_ParentOwner
        End Get
        Set(ByVal value As String)
            m_ParentOwner = value
        End Set
    End Property

    Private m_StoreType As String
    Public Property StoreType As String
        Get
            Return m_StoreType
        End Get
        Set(ByVal value As String)
            m_StoreType = value
        End Set
    End Property

    ''' <summary>
    ''' These auto-properties raise no change notification, so a value set after a view binds is not
    ''' shown until the binding refreshes.
    ''' </summary>
    Public Property InitialAuthDate As Date?
    Public Property ParentOrOwner As String
    Public Property PeerGroupChangeDate As Date?
    Public Property VendorsAnnualSales As Decimal
    Public Property VendorsNumberOfParticipantsServed As Integer
    Public Property VendorsPopulationCenterSize As Integer

    Private m_SuggestedPeerGroupID As Integer

    Public Property SuggestedPeerGroupID As Integer
        Get
            Return m_SuggestedPeerGroupID
        End Get
        Set(ByVal value As Integer)
            m_SuggestedPeerGroupID = value
        End Set
    End Property
    Private m_SuggestedPeerGroupName As String

    Public Property SuggestedPeerGroupName As String
        Get
            Return m_SuggestedPeerGroupName
        End Get
        Set(ByVal value As String)
            m_SuggestedPeerGroupName = value
        End Set
    End Property
    Private m_NextBestPeerGroupID As Integer

    Public Property NextBestPeerGroupID As Integer
        Get
            Return m_NextBestPeerGroupID
        End Get
        Set(ByVal value As Integer)
            m_NextBestPeerGroupID = value
        End Set
    End Property
    Private m_NextBestPeerGroupName As String

    Public Property NextBestPeerGroupName As String
        Get
            Return m_NextBestPeerGroupName
        End Get
        Set(ByVal value As String)
            m_NextBestPeerGroupName = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here means no figure is available, which stays distinct from a sales total of zero;
    ''' the six- and twelve-month fields follow the same rule.
    ''' </summary>
    Private m_Sales03Months As Decimal?

    Public Property Sales03Months As Decimal?
        Get
            Return m_Sales03Months
        End Get
        Set(ByVal value As Decimal?)
            m_Sales03Months = value
        End Set
    End Property

    Private m_Sales06Months As Decimal?

    Public Property Sales06Months As Decimal?
        Get
            Return m_Sales06Months
        End Get
        Set(ByVal value As Decimal?)
            m_Sales06Months = value
        End Set
    End Property

    Private m_Sales12Months As Decimal?

    Public Property Sales12Months As Decimal?
        Get
            Return m_Sales12Months
        End Get
        Set(ByVal value As Decimal?)
            m_Sales12Months = value
        End Set
    End Property


    Private m_Selected As Boolean
    ''' <summary>
    ''' The event fires only when the flag is set to True, and it fires on every True assignment
    ''' even if the row is already selected; clearing the flag notifies the view but publishes
    ''' nothing.
    ''' </summary>
    Public Property Selected As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal value As Boolean)
            m_Selected = value
            If value Then
                EventAggregatorservice.EventService.GetEvent(Of MassPeerGroupEvalItemSelectedPeerGroupRecordEvent).Publish(Nothing)
            End If
            RaisePropertyChanged("Selected")
        End Set

    End Property

    Private m_SelectedSuggested As Boolean
    Public Property SelectedSuggested As Boolean
        Get
            Return m_SelectedSuggested
        End Get
        Set(ByVal value As Boolean)
            m_SelectedSuggested = value
            If value Then
                EventAggregatorservice.EventService.GetEvent(Of MassPeerGroupEvalItemSelectedPeerGroupRecordEvent).Publish(Nothing)
                ' Example: with SelectedNextBest True, setting this to True stores True,
                ' publishes, then assigns False to SelectedNextBest. That setter skips its own
                ' branch and raises "SelectedNextBest" before control returns here to raise
                ' "SelectedSuggested". Because the cascade passes False, the two setters cannot
                ' call each other back and forth.
                SelectedNextBest = False
            End If
            RaisePropertyChanged("SelectedSuggested")
        End Set

    End Property

    Private m_SelectedNextBest As Boolean
    Public Property SelectedNextBest As Boolean
        Get
            Return m_SelectedNextBest
        End Get
        Set(ByVal value As Boolean)
            m_SelectedNextBest = value
            If value Then
                EventAggregatorservice.EventService.GetEvent(Of MassPeerGroupEvalItemSelectedPeerGroupRecordEvent).Publish(Nothing)
                ' Mirror of the clearing in SelectedSuggested; dropping either assignment would
                ' let both choices stay on at once.
                SelectedSuggested = False
            End If
            RaisePropertyChanged("SelectedNextBest")
        End Set

    End Property

    Private m_Enabled As Boolean
    ''' <summary>
    ''' Enabled and NextBestEnabled notify the view but enforce nothing themselves; no code here
    ''' ties them to the selection flags or blocks selection while they are False.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal value As Boolean)
            m_Enabled = value
            RaisePropertyChanged("Enabled")
        End Set

    End Property

    Private m_NextBestEnabled As Boolean
    Public Property NextBestEnabled As Boolean
        Get
            Return m_NextBestEnabled
        End Get
        Set(ByVal value As Boolean)
            m_NextBestEnabled = value
            RaisePropertyChanged("NextBestEnabled")
        End Set
    End Property
    Private m_Applicant As Boolean
    ''' <summary>
    ''' Applicant and Override are plain flags with no notification or side effects.
    ''' </summary>
    Public Property Applicant As Boolean
        Get
            Return m_Applicant
        End Get
        Set(ByVal value As Boolean)
            m_Applicant = value
        End Set

    End Property
    Private m_Override As Boolean
    Public Property Override As Boolean
        Get
            Return m_Override
        End Get
        Set(ByVal value As Boolean)
            m_Override = value
        End Set

    End Property

    Private m_Foreground As SolidColorBrush
    ''' <summary>
    ''' Foreground and FontStyle are styling values held for the view, and replacing either one does
    ''' not notify it.
    ''' </summary>
    Public Property Foreground As SolidColorBrush
        Get
            Return m_Foreground
        End Get
        Set(ByVal value As SolidColorBrush)
            m_Foreground = value
        End Set
    End Property

    Private m_FontStlye As String
    Public Property FontStyle As String
        Get
            Return m_FontStlye
        End Get
        Set(ByVal value As String)
            m_FontStlye = value
        End Set
    End Property

#End Region

#End Region

End Class
