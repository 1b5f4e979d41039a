Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Model

''' <summary>
''' View model for the compliance buy search screen. Exactly one of the four search modes is
''' meant to be on at a time; turning a mode on clears the vendor and date filters and any
''' earlier results.
''' </summary>
Public Class ComplianceBuyDetail
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Fields"
    ''' <summary>
    ''' Holds the number of search results
    ''' </summary>
    Private m_ResultsCount As Integer

    ''' <summary>
    ''' Holds a cached list of local agencies the user has access to
    ''' </summary>
    Private m_AllowedLocalAgencyIDs As List(Of Integer)

    ''' <summary>
    ''' Holds the starting date for searching issued food instruments
    ''' </summary>
    Private m_StartingDate As Date?

    ''' <summary>
    ''' Holds the ending date for searching issued food instruments
    ''' </summary>
    Private m_EndingDate As Date?

    ''' <summary>
    ''' Holds the selected Vendor for searching issued food instruments
    ''' </summary>
    Private m_VendorID As Integer?

    ''' <summary>
    ''' Holds the name of the selected Vendor for searching issued food instruments
    ''' </summary>
    Private m_VendorName As String

    ''' <summary>
    ''' Holds the WicID of the selected Vendor for searching issued food instruments
    ''' </summary>
    Private m_VendorWicID As String

    ''' <summary>
    ''' Holds whether to search for redeemed EBTs
    ''' </summary>
    Private m_RedeemedEBTs As Boolean

    ''' <summary>
    ''' Holds whether to search for non-redeemed EBTs
    ''' </summary>
    Private m_NonRedeemedEBTs As Boolean

    ''' <summary>
    ''' Holds whether to search for redeemed FIs
    ''' </summary>
    Private m_RedeemedFIs As Boolean

    ''' <summary>
    ''' Holds whether to search for non-redeemed FIs
    ''' </summary>
    Private m_NonRedeemedFIs As Boolean

    ''' <summary>
    ''' Holds the search results for the redeemed food instruments
    ''' </summary>
    Private m_RedeemedFoodInstruments As List(Of ComplianceBuySearchResult)

    ''' <summary>
    ''' Holds the search results for the non-redeemed food instruments
    ''' </summary>
    Private m_NonRedeemedFoodInstruments As List(Of ComplianceBuySearchResult)

    ''' <summary>
    ''' Holds the search results for the EBT transactions redeemed
    ''' </summary>
    Private m_EBTRedemptionTransactionDetails As List(Of ComplianceBuySearchResult)

    ''' <summary>
    ''' Holds the search results for the EBT transactions not redeemed
    ''' </summary>
    Private m_EBTNonRedemptionTransactionDetails As List(Of ComplianceBuySearchResult)

#End Region


#Region "Construction"

    ''' <summary>
    ''' Initialize turns one mode on through its property setter, so the filters and results
    ''' start out cleared.
    ''' </summary>
    Public Sub New()
        Me.HelpLink = Help.View_Compliance_Buy_Detail
        Initialize()
    End Sub

    ''' <summary>
    ''' Read-only label and tooltip texts from the string table for the UPC fields; they never
    ''' raise change notifications.
    ''' </summary>
    Public ReadOnly Property UpcCode As String
        Get
            Return StringTable.ComplianceBuyAddItemsPopup.UpcCode
        End Get
    End Property
    Public ReadOnly Property UpcCodeToolTip As String
        Get
            Return StringTable.ComplianceBuyAddItemsPopup.UpcCodeToolTip
        End Get
    End Property
    Public ReadOnly Property UpcDescription As String
        Get
            Return StringTable.ComplianceBuyAddItemsPopup.UpcDescription
        End Get
    End Property
    Public ReadOnly Property UpcDescriptionToolTip As String
        Get
            Return StringTable.ComplianceBuyAddItemsPopup.UpcDescriptionToolTip
        End Get
    End Property

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets/Sets the number of results
    ''' </summary>
    ''' <value>The results to be displayed count.</value>
    Public Property ResultsCount() As Integer
        Get
            Return m_ResultsCount
        End Get
        Set(value As Integer)
            If (m_ResultsCount <> value) Then
                m_ResultsCount = value
                ProcessPropertyChanged(False, "ResultsCount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets allowed LocalAgencyIDs for the current user to filter search results.
    ''' </summary>
    Private ReadOnly Property AllowedLocalAgencyIDs As List(Of Integer)
        Get
            ' Nothing means no agency filter for users who have the override permission.
            ' HasAccess is called on every read; only the agency list is cached.
            If (SecurityManager.HasAccess(Model.AppPermission.CodeEnum.OverrideViewingAssessMonthViolations, True) = True) Then Return Nothing
            If (m_AllowedLocalAgencyIDs Is Nothing) Then
                ' Loaded once per instance and reused. An empty list rejects every vendor in
                ' SearchForVendorByWicID.
                m_AllowedLocalAgencyIDs = AppUser.GetLocalAgencyIDsByAppUserAppPermissionCode(AppUser.LoggedInUserID, Model.AppPermission.CodeEnum.OverrideViewingAssessMonthViolations).ToList
            End If
            Return m_AllowedLocalAgencyIDs
        End Get
    End Property

    ''' <summary>
    ''' Gets/set whether EBT feature is being enabled.
    ''' </summary>
    ''' <value>True/False</value>
    Public ReadOnly Property IsEBTEnabled As Boolean
        Get
            ' Read from the configuration on every get, not cached here.
            Return SystemConfiguration.Current.IsEBTEnabled
        End Get
    End Property

    ''' <summary>
    ''' Inverse of IsEBTEnabled, exposed as its own property so bindings can use it directly.
    ''' </summary>
    Public ReadOnly Property IsEBTNotEnabled As Boolean
        Get
            Return Not IsEBTEnabled
        End Get
    End Property
    ''' <summary>
    ''' Gets the "No results were found" message.
    ''' </summary>
    ''' <value>The no results found message.</value>
    Public ReadOnly Property NoResultsFound() As String
        Get
            Return StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the starting date for searching issued food instruments.
    ''' </summary>
    ''' <value>The starting date.</value>
    Public Property StartingDate As Date?
        Get
            Return m_StartingDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_StartingDate, value) Then
                m_StartingDate = value
                ' Both names are raised because the start-after-end check in
                ' OnPropertyChangedValidate is keyed to StartingDate but also depends on
                ' EndingDate.
                ProcessPropertyChanged(False, "StartingDate", "EndingDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the ending date for searching issued food instruments.
    ''' </summary>
    ''' <value>The ending date.</value>
    Public Property EndingDate As Date?
        Get
            Return m_EndingDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_EndingDate, value) Then
                m_EndingDate = value
                ' Raises StartingDate as well so the start-after-end check runs again when
                ' only the end date moves.
                ProcessPropertyChanged(False, "StartingDate", "EndingDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the currently selected Vendor ID for searching issued food instruments.
    ''' </summary>
    ''' <value>The Vendor ID to search for.</value>
    Public ReadOnly Property VendorID As Integer?
        Get
            Return m_VendorID
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the selected Vendor for searching issued food instruments.
    ''' </summary>
    ''' <value>The name of the Vendor to search for.</value>
    Public ReadOnly Property VendorName As String
        Get
            Return m_VendorName
        End Get
    End Property

    ''' <summary>
    ''' Gets whether to display the VendorName field
    ''' </summary>
    Public ReadOnly Property VendorNameVisible As Boolean
        Get
            Return m_VendorID.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the currently selected Vendor WicID for searching issued food instruments.
    ''' </summary>
    ''' <value>The wic ID of the Vendor to search for.</value>
    Public Property VendorWicID As String
        Get
            Return m_VendorWicID
        End Get
        Set(value As String)
            If Not Object.Equals(m_VendorWicID, value) Then
                m_VendorWicID = value
                ' A blank or whitespace ID clears the vendor without a lookup. Any other text
                ' is looked up, and an unknown or out-of-agency ID leaves VendorID empty,
                ' which validation reports.
                If String.IsNullOrWhiteSpace(m_VendorWicID) Then
                    m_VendorID = Nothing
                    m_VendorName = Nothing
                Else
                    SearchForVendorByWicID()
                End If
                ' m_VendorID and m_VendorName are written directly above, so this single call
                ' is their only change notification.
                ProcessPropertyChanged(False, "VendorWicID", "VendorID", "VendorName", "VendorNameVisible")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets/Sets whether to search for redeemed EBTs.
    ''' </summary>
    Public Property RedeemedEBTs As Boolean
        Get
            Return m_RedeemedEBTs
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_RedeemedEBTs, value) Then
                m_RedeemedEBTs = value
                ' The other three flags are cleared through their fields, not their setters,
                ' to avoid re-entering this logic. Setting False only notifies its own name,
                ' so all four flags can end up False; a search then finds nothing and the
                ' count is 0.
                If m_RedeemedEBTs = True Then
                    m_NonRedeemedEBTs = False
                    m_RedeemedFIs = False
                    m_NonRedeemedFIs = False
                    ProcessPropertyChanged(False, "RedeemedEBTs", "NonRedeemedEBTs", "RedeemedFIs", "NonRedeemedFIs", "SearchCriteriaVisible")
                    ClearSearchParameters()
                    ClearSearchData()
                Else
                    ProcessPropertyChanged(False, "RedeemedEBTs")
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets/Sets whether to search for non-redeemed EBTs
    ''' </summary>
    Public Property NonRedeemedEBTs As Boolean
        Get
            Return m_NonRedeemedEBTs
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_NonRedeemedEBTs, value) Then
                m_NonRedeemedEBTs = value
                ' Same exclusive-mode rule as RedeemedEBTs.
                If m_NonRedeemedEBTs = True Then
                    m_RedeemedEBTs = False
                    m_RedeemedFIs = False
                    m_NonRedeemedFIs = False
                    ProcessPropertyChanged(False, "RedeemedEBTs", "NonRedeemedEBTs", "RedeemedFIs", "NonRedeemedFIs", "SearchCriteriaVisible")
                    ClearSearchParameters()
                    ClearSearchData()
                Else
                    ProcessPropertyChanged(False, "NonRedeemedEBTs")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether to search for redeemed FIs
    ''' </summary>
    Public Property RedeemedFIs As Boolean
        Get
            Return m_RedeemedFIs
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_RedeemedFIs, value) Then
                m_RedeemedFIs = value
                ' Same exclusive-mode rule as RedeemedEBTs.
                If m_RedeemedFIs = True Then
                    m_RedeemedEBTs = False
                    m_NonRedeemedEBTs = False
                    m_NonRedeemedFIs = False
                    ProcessPropertyChanged(False, "RedeemedEBTs", "NonRedeemedEBTs", "RedeemedFIs", "NonRedeemedFIs", "SearchCriteriaVisible")
                    ClearSearchParameters()
                    ClearSearchData()
                Else
                    ProcessPropertyChanged(False, "RedeemedFIs")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether to search for non-redeemed FIs
    ''' </summary>
    Public Property NonRedeemedFIs As Boolean
        Get
            Return m_NonRedeemedFIs
        End Get
        Set(value As Boolean)
            If Not Object.Equals(m_NonRedeemedFIs, value) Then
                m_NonRedeemedFIs = value
                ' Same exclusive-mode rule as RedeemedEBTs.
                If m_NonRedeemedFIs = True Then
                    m_RedeemedEBTs = False
                    m_NonRedeemedEBTs = False
                    m_RedeemedFIs = False
                    ProcessPropertyChanged(False, "RedeemedEBTs", "NonRedeemedEBTs", "RedeemedFIs", "NonRedeemedFIs", "SearchCriteriaVisible")
                    ClearSearchParameters()
                    ClearSearchData()
                Else
                    ProcessPropertyChanged(False, "NonRedeemedFIs")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets whether any search results should be visible
    ''' </summary>
    Public ReadOnly Property ItemsVisible As Boolean
        Get
            ' True when any of the four result lists has at least one row.
            Return (EBTRedemptionTransactionDetailsVisible Or EBTNonRedemptionTransactionDetailsVisible Or RedeemedFoodInstrumentsVisible Or NonRedeemedFoodInstrumentsVisible)
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the search criteria should be visible
    ''' </summary>
    Public ReadOnly Property SearchCriteriaVisible As Boolean
        Get
            ' Filters are hidden in both non-redeemed modes. Switching modes has already
            ' cleared them, so those searches run with no vendor and no dates.
            Return (Not NonRedeemedFIs AndAlso Not NonRedeemedEBTs)
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the RedeemedFoodInstruments should be visible.
    ''' </summary>
    Public ReadOnly Property RedeemedFoodInstrumentsVisible As Boolean
        Get
            ' Reads the field rather than the property so the check does not create an empty
            ' list. Nothing and empty both give False.
            Return (Not m_RedeemedFoodInstruments Is Nothing AndAlso m_RedeemedFoodInstruments.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the Redeemed Food Instruments for display.
    ''' </summary>
    Public Property RedeemedFoodInstruments() As List(Of ComplianceBuySearchResult)
        Get
            ' Never returns Nothing. If a search returns Nothing, Count reads 0 through this
            ' getter.
            If (m_RedeemedFoodInstruments Is Nothing) Then m_RedeemedFoodInstruments = New List(Of ComplianceBuySearchResult)
            Return m_RedeemedFoodInstruments
        End Get
        Set(value As List(Of ComplianceBuySearchResult))
            ' Reference comparison only: assigning the same list again after changing its
            ' contents raises no notification.
            If (m_RedeemedFoodInstruments IsNot value) Then
                m_RedeemedFoodInstruments = value
                ProcessPropertyChanged(False, "RedeemedFoodInstruments", "RedeemedFoodInstrumentsVisible", "ItemsVisible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets whether the NonRedeemedFoodInstruments should be visible.
    ''' </summary>
    Public ReadOnly Property NonRedeemedFoodInstrumentsVisible As Boolean
        Get
            Return (Not m_NonRedeemedFoodInstruments Is Nothing AndAlso m_NonRedeemedFoodInstruments.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the Non-Redeemed Food Instruments for display.
    ''' </summary>
    Public Property NonRedeemedFoodInstruments() As List(Of ComplianceBuySearchResult)
        Get
            ' Lazily replaced with an empty list, as with RedeemedFoodInstruments.
            If (m_NonRedeemedFoodInstruments Is Nothing) Then m_NonRedeemedFoodInstruments = New List(Of ComplianceBuySearchResult)
            Return m_NonRedeemedFoodInstruments
        End Get
        Set(value As List(Of ComplianceBuySearchResult))
            If (m_NonRedeemedFoodInstruments IsNot value) Then
                m_NonRedeemedFoodInstruments = value
                ProcessPropertyChanged(False, "NonRedeemedFoodInstruments", "NonRedeemedFoodInstrumentsVisible", "ItemsVisible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets whether the EBTRedemptionTransactions should be visible.
    ''' </summary>
    Public ReadOnly Property EBTRedemptionTransactionDetailsVisible As Boolean
        Get
            Return (Not m_EBTRedemptionTransactionDetails Is Nothing AndAlso m_EBTRedemptionTransactionDetails.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the EBT Redemption Transactions for display.
    ''' </summary>
    Public Property EBTRedemptionTransactionDetails() As List(Of ComplianceBuySearchResult)
        Get
            ' Lazily replaced with an empty list, as with RedeemedFoodInstruments.
            If (m_EBTRedemptionTransactionDetails Is Nothing) Then m_EBTRedemptionTransactionDetails = New List(Of ComplianceBuySearchResult)
            Return m_EBTRedemptionTransactionDetails
        End Get
        Set(value As List(Of ComplianceBuySearchResult))
            If (m_EBTRedemptionTransactionDetails IsNot value) Then
                m_EBTRedemptionTransactionDetails = value
                ProcessPropertyChanged(False, "EBTRedemptionTransactionDetails", "EBTRedemptionTransactionDetailsVisible", "ItemsVisible")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets whether the NonRedeemedTransactionDetails should be visible.
    ''' </summary>
    Public ReadOnly Property EBTNonRedemptionTransactionDetailsVisible As Boolean
        Get
            Return (Not m_EBTNonRedemptionTransactionDetails Is Nothing AndAlso m_EBTNonRedemptionTransactionDetails.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the EBT Non-Redemption Transactions for display.
    ''' </summary>
    Public Property EBTNonRedemptionTransactionDetails() As List(Of ComplianceBuySearchResult)
        Get
            ' Lazily replaced with an empty list, as with RedeemedFoodInstruments.
            If (m_EBTNonRedemptionTransactionDetails Is Nothing) Then m_EBTNonRedemptionTransactionDetails = New List(Of ComplianceBuySearchResult)
            Return m_EBTNonRedemptionTransactionDetails
        End Get
        Set(value As List(Of ComplianceBuySearchResult))
            If (m_EBTNonRedemptionTransactionDetails IsNot value) Then
                m_EBTNonRedemptionTransactionDetails = value
                ProcessPropertyChanged(False, "EBTNonRedemptionTransactionDetails", "EBTNonRedemptionTransactionDetailsVisible", "ItemsVisible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the Vendor search popup
    ''' </summary>
    Private m_VendorSearchPopup As ComplianceBuySearchForSingleVendorPopup

    ''' <summary>
    ''' Gets the Vendor search popup
    ''' </summary>
    ''' <value>The Vendor search popup</value>
    Public Property VendorSearchPopup As ComplianceBuySearchForSingleVendorPopup
        Get
            ' Created on first use and subscribed once, so OnVendorSelected receives its
            ' selections.
            If (m_VendorSearchPopup Is Nothing) Then
                m_VendorSearchPopup = New ComplianceBuySearchForSingleVendorPopup(True)
                AddHandler m_VendorSearchPopup.SelectedVendor, AddressOf OnVendorSelected
            End If
            Return m_VendorSearchPopup
        End Get
        Set(value As ComplianceBuySearchForSingleVendorPopup)
            ' An assignment is ignored until the getter has created a popup.
            If (m_VendorSearchPopup IsNot Nothing) Then
                m_VendorSearchPopup = value
                If (m_VendorSearchPopup IsNot Nothing) Then
                    ' Removing before adding keeps OnVendorSelected attached only once to the
                    ' assigned popup.
                    RemoveHandler m_VendorSearchPopup.SelectedVendor, AddressOf OnVendorSelected
                    AddHandler m_VendorSearchPopup.SelectedVendor, AddressOf OnVendorSelected
                End If
                RaisePropertyChanged("VendorSearchPopup")
            End If
        End Set
    End Property
#End Region

#Region "Commands"

    ''' <summary>
    ''' Gets CancelCommand
    ''' </summary>
    ''' <value>The cancel command.</value>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' A new command object is returned on every read.
            Return New RelayCommand(AddressOf OnCancelCommand)
        End Get
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            ' Ignores the assigned value and always stores False, so this screen is never made
            ' read-only through this property.
            MyBase.PageIsReadOnly = False
        End Set
    End Property

    ''' <summary>
    ''' Gets the SearchForVendor command
    ''' </summary>
    Public ReadOnly Property SearchForVendor As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchForVendor)
        End Get
    End Property

    ''' <summary>
    ''' Gets the ClearCommand command
    ''' </summary>
    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearCommand)
        End Get
    End Property

    ''' <summary>
    ''' Gets the SearchCommand command
    ''' </summary>
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchCommand)
        End Get
    End Property
    ''' <summary>
    ''' Gets the print Command
    ''' </summary>
    ''' <value>The print Command.</value>
    Public ReadOnly Property PrintCommand As ICommand
        Get
            ' Printing is only available when the user is not read-only for
            ' UpdateComplianceBuy.
            Return New RelayCommand(AddressOf OnPrintCommand, Function() (Not SecurityManager.IsReadOnly(Model.AppPermission.CodeEnum.UpdateComplianceBuy, False)))
        End Get
    End Property


#End Region

#Region "Methods"
    ''' <summary>
    ''' Initializes this instance.
    ''' </summary>
    Private Sub Initialize()
        ' Defaults to redeemed EBT when EBT is enabled, and to redeemed FIs otherwise.
        If IsEBTEnabled Then
            RedeemedEBTs = True
        Else
            RedeemedFIs = True
        End If
    End Sub
    ''' <summary>
    ''' Searches for a Vendor based upon the VendorWicID property
    ''' </summary>
    Private Sub SearchForVendorByWicID()
        Dim oVendor As Tormevo.Model.Vendor = Tormevo.Model.Vendor.GetVendorByWicID(m_VendorWicID)
        ' A vendor from a local agency outside the allowed list is treated as not found. A
        ' vendor with no LocalAgencyID is checked as -1.
        If oVendor IsNot Nothing AndAlso AllowedLocalAgencyIDs IsNot Nothing AndAlso Not AllowedLocalAgencyIDs.Contains(oVendor.LocalAgencyID.GetValueOrDefault(-1)) Then
            oVendor = Nothing
        End If
        If (oVendor Is Nothing) Then
            m_VendorID = Nothing
            m_VendorName = Nothing
        Else
            m_VendorID = oVendor.ID
            m_VendorName = oVendor.Name
        End If
    End Sub
    ''' <summary>
    ''' Called when a Vendor is selected from the VendorSearchControl
    ''' </summary>
    ''' <param name="Vendor">The selected Vendor.</param>
    Private Sub OnVendorSelected(ByVal Vendor As VendorSearchResult)
        ' A Nothing selection only closes the popup and keeps the current vendor. Otherwise
        ' the WicID setter repeats the lookup and the agency check.
        If Vendor IsNot Nothing Then
            Me.VendorWicID = Vendor.WicID
        End If
        Me.VendorSearchPopup.ShowPopup = False
    End Sub
    ''' <summary>
    ''' Clears the search parameters.
    ''' </summary>
    Private Sub ClearSearchParameters()
        ' Goes through the setters so the vendor fields are reset and the notifications and
        ' validation run.
        Me.VendorWicID = Nothing
        Me.StartingDate = Nothing
        Me.EndingDate = Nothing
        ' Runs after the assignments so errors raised while resetting the fields are removed
        ' too.
        Me.ClearAllValidationErrors()
    End Sub
    ''' <summary>
    ''' Clears the search results.
    ''' </summary>
    Private Sub ClearSearchData()
        ' Setting Nothing hides each list through its Visible property. The getters recreate
        ' empty lists when they are next read.
        Me.EBTRedemptionTransactionDetails = Nothing
        Me.EBTNonRedemptionTransactionDetails = Nothing
        Me.RedeemedFoodInstruments = Nothing
        Me.NonRedeemedFoodInstruments = Nothing
        Me.ResultsCount = 0
    End Sub
    ''' <summary>
    ''' Searches the items.
    ''' </summary>
    Private Sub SearchForItems()
        Dim iCount As Integer = 0
        ' Only the branch for the active mode runs, so += and = give the same result here.
        If RedeemedEBTs = True Then
            Me.EBTRedemptionTransactionDetails = Model.ComplianceBuy.SearchForRedeemedEBTTransactionDetails(Me.VendorID, Me.StartingDate, Me.EndingDate)
            iCount += Me.EBTRedemptionTransactionDetails.Count
        ElseIf NonRedeemedEBTs = True Then
            Me.EBTNonRedemptionTransactionDetails = Model.ComplianceBuy.SearchForNonRedeemedEBTTransactionDetails(Me.VendorID, Me.StartingDate, Me.EndingDate)
            iCount += Me.EBTNonRedemptionTransactionDetails.Count
        ElseIf RedeemedFIs = True Then
            Me.RedeemedFoodInstruments = Model.ComplianceBuy.SearchForRedeemedFoodInstruments(Me.VendorID, Me.StartingDate, Me.EndingDate)
            iCount = Me.RedeemedFoodInstruments.Count
        ElseIf NonRedeemedFIs = True Then
            Me.NonRedeemedFoodInstruments = Model.ComplianceBuy.SearchForNonRedeemedFoodInstruments(Me.VendorID, Me.StartingDate, Me.EndingDate)
            iCount = Me.NonRedeemedFoodInstruments.Count
        End If
        ' For example, 12 rows post "12 records found.", and 0 rows post the no-results
        ' message.
        If (iCount > 0) Then
            PostStatusMessage(iCount & " records found.")
        Else
            PostStatusMessage(Me.NoResultsFound)
        End If
        Me.ResultsCount = iCount
    End Sub
    ''' <summary>
    ''' Called when a Vendor search occurs.
    ''' </summary>
    ''' <param name="value">The value.</param>
    Private Sub OnThreadedSearch(value As Object)
        Try
            ' Clearing first keeps results from an earlier mode from showing next to the new
            ' ones.
            Me.ClearSearchData()
            Me.SearchForItems()
        Finally
            ' Always resets the loading state set in OnSearchCommand, even if a search throws.
            Me.IsPageLoading = False
        End Try
    End Sub

    Private Sub OnSearchForVendor(Value As Object)
        Me.VendorSearchPopup.ShowPopup = True
    End Sub

    Private Sub OnClearCommand(Value As Object)
        ' Resets the filters only; the current results and count stay on screen.
        Me.ClearSearchParameters()
    End Sub

    ''' <summary>
    ''' Searching is blocked only while a filter has a validation error; empty filters are
    ''' allowed.
    ''' </summary>
    Private Sub OnSearchCommand(Value As Object)

        'Search can occur with no filters selected
        If ValidateProperties("VendorWicID", "StartingDate", "EndingDate") Then
            ' Set before the task starts; OnThreadedSearch clears it when the search ends.
            Me.IsPageLoading = True
            Me.StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Handles the CancelCommand event.
    ''' </summary>
    Private Sub OnCancelCommand(NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Called when a property has changed.
    ''' </summary>
    ''' <param name="e">The <see cref="System.ComponentModel.PropertyChangedEventArgs" /> instance containing the event data.</param>
    Protected Overrides Sub OnPropertyChangedValidate(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Runs the base validation before the screen-specific rules below.
        MyBase.OnPropertyChangedValidate(e)
        Select Case e.PropertyName
            Case "StartingDate"
                ' Future dates are rejected for both bounds.
                If (m_StartingDate.HasValue AndAlso m_StartingDate > TormevoDateTime.Now) Then
                    AddValidationError("StartingDate", StringTable.ValidationErrorMessages.DateFormats.CannotBeFuture, MessageType.Erratum)
                End If
                ' The start-after-end error is always reported on StartingDate, never on
                ' EndingDate.
                If (m_StartingDate.HasValue AndAlso m_EndingDate.HasValue AndAlso m_StartingDate > m_EndingDate) Then
                    AddValidationError("StartingDate", StringTable.ComplianceBuy.ValidationErrorMessages.StartingDateExceed, MessageType.Erratum)
                End If
            Case "EndingDate"
                If (m_EndingDate.HasValue AndAlso m_EndingDate > TormevoDateTime.Now) Then
                    AddValidationError("EndingDate", StringTable.ValidationErrorMessages.DateFormats.CannotBeFuture, MessageType.Erratum)
                End If
            Case "VendorWicID"
                ' Any non-blank ID that did not resolve is reported here, whether the vendor
                ' does not exist or is outside the user's agencies.
                If (Not String.IsNullOrWhiteSpace(VendorWicID)) AndAlso Not m_VendorID.HasValue Then
                    AddValidationError("VendorWicID", StringTable.ComplianceBuy.ValidationErrorMessages.VendorWicIDInvalid, MessageType.Erratum)
                End If
        End Select
    End Sub

    Private Sub OnPrintCommand(NavigateTo As Object)
        ' Building and storing the PDF happen outside the Try, so failures there propagate to
        ' the caller.
        Dim data As Byte() = Worksheets.PrintComplianceBuyLog()
        Dim fileStorage As New FileStorage
        Dim fileName As String = fileStorage.ImportBytesToIsolatedStorageFile(data, ".pdf")
        Try
            ' Only opening the file is guarded; a failure there is logged and shown as a
            ' warning.
            RawPrinterHelper.OpenToPrintDocument(fileName)
        Catch ex As Exception
            ExceptionLog.AddEntry("PDF Preview Error", ex)
            PostStatusMessage(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, Events.StatusMessageTypeEnum.Warning)
        End Try
    End Sub
#End Region
End Class
