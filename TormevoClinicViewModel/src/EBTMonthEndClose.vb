' Builds the month-end close screen for one participation month. It gathers food-instrument and
' EBT benefit counts into two summary trees, shows redemption totals, and on confirmation saves a
' month-end close record. The two-argument constructor reads its counts from the stored close
' record for the month. The single-argument constructor computes them live from issuance,
' redemption, void and exception queries. Closing runs from the Close command through a
' confirmation box to a background save, which stores the comment thread, writes the record and
' navigates back. BenefitNodesVM, categoryVM and subCatVM are the three tree levels that BuildTree
' fills.
Imports Ionic.Zip
Imports Tormevo.Model
Imports System.Transactions
Imports System.Timers
Imports System.Windows
Imports System.Windows.Input

Public Class EBTMonthEndClose
    Inherits ViewModelBase


#Region "member variables"
    Private m_ParticipationMonth As ParticipationMonth
    ''' <summary>
    ''' Set only in OnCloseMonth and copied into the record by the background save, so the
    ''' confirmation step must run before any save.
    ''' </summary>
    Private m_ParticipationCount As Integer
    ''' <summary>
    ''' Backing cache for TotalTormevoRedemptionPaid; a value of zero means not yet loaded.
    ''' </summary>
    Private m_TotalTormevoRedemptionPaid As Decimal
    ''' <summary>
    ''' Backing cache for TotalEBTRedemptionPaid; a value of zero means not yet loaded.
    ''' </summary>
    Private m_TotalEBTRedemptionPaid As Decimal
    Private m_ClosingMonth As String
    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' Starts as an empty record. The two-argument constructor replaces it with the stored one, so
    ''' a save from the single-argument path writes a fresh record whose ID comes back from Save.
    ''' </summary>
    Private m_MonthEndClose As MonthEndClose = New MonthEndClose
    ''' <summary>
    ''' Read once when the object is built, whereas several queries below read
    ''' AppUser.SelectedStateAgency.ID at the moment they run.
    ''' </summary>
    Private m_StateAgencyID As Integer = AppUser.GetStateAgencyID

#End Region

#Region "Constructors"
    Public Sub New(PM As ParticipationMonth, IsMonthClosed As Boolean)
        ' Both summary lists must exist before BuildTree runs, because BuildTree appends to them
        ' rather than creating them.
        ToTalFoodBenefitsSummary = New List(Of BenefitNodesVM)
        ToTalEBTBenefitsSummary = New List(Of BenefitNodesVM)
        ' The Close command's CanExecute reads this flag, so Close is enabled exactly when
        ' IsMonthClosed is False.
        CloseMonthEnabled = Not IsMonthClosed
        m_ParticipationMonth = PM
        ClosingMonth = m_ParticipationMonth.Description
        ' Replaces the empty record from the field initializer, so the counts below and any
        ' comment thread ID come from what was stored for this month and agency.
        m_MonthEndClose = MonthEndClose.GetMonthEndCloseByParticipationMonth(m_ParticipationMonth.ID, m_StateAgencyID)
        FIRedeemed = m_MonthEndClose.FoodRedeemedCount
        FIVoided = m_MonthEndClose.FoodVoidedCount
        FIExpired = m_MonthEndClose.FoodExpiredCount
        ' The stored unmatched count may be Nothing; the If operator turns that into 0.
        FIUnmatched = If(m_MonthEndClose.FIUnmatched, 0)
        ' For a closed month, issued is the count stored at closing. An open month instead
        ' sums the issuance list.
        TotalFIIssued = m_MonthEndClose.FoodIssuedCount
        Dim EnrollmentOrExtensions As New List(Of CatHelper)
        Dim lostorbconvert As New List(Of CatHelper)
        Dim PurchaseCategoryList As New List(Of CatHelper)
        ' Fills the three caller-owned lists in place; BuildTree then turns each list into one
        ' root node.
        MonthEndClose.GetFoodBenefitDetails(EnrollmentOrExtensions, lostorbconvert, PurchaseCategoryList, m_ParticipationMonth, m_StateAgencyID)
        ' The call order fixes the order of the root nodes in the food tree: issued, then voided,
        ' then redeemed.
        BuildTree(EnrollmentOrExtensions, "Benefits Issued , Total Count", False) 'Tormevo Food Benefit Summary
        BuildTree(lostorbconvert, "Benefits Voided , Total Count", False) 'Tormevo Food voided Benefit Summary
        BuildTree(PurchaseCategoryList, "Benefits Redeemed , Total Count", False)  'Tormevo Food Redeemed  Benefit Summary
        Dim EBTEnrollments As New List(Of CatHelper)
        Dim EBTVoids As New List(Of CatHelper)
        ' Fills the EBT issued and voided lists in place, giving two roots in the EBT tree.
        EBTBenefitActivity.GetEBTBenefitActivityDetails(EBTEnrollments, EBTVoids, m_ParticipationMonth, m_StateAgencyID)
        BuildTree(EBTEnrollments, "Benefits Issued , Total Count", True) 'EBT Benefit Summary
        BuildTree(EBTVoids, "Benefits Voided , Total Count", True)
    End Sub

    ''' <summary>
    ''' Used for an open month: no stored record is loaded, and Initialize computes every count
    ''' live.
    ''' </summary>
    Public Sub New(ByVal ParticipationMonth As ParticipationMonth)
        m_ParticipationMonth = ParticipationMonth 'grab the participation month from dashboard
        CloseMonthEnabled = True
        Initialize()
    End Sub
#End Region
    ''' <summary>
    ''' Both branches set the closing month from the month passed in and compute the values live, so
    ''' the result is the same whether or not a closed month already exists.
    ''' </summary>
    Private Sub Initialize()
        Dim lastClosedMonth As MonthEndClose = MonthEndClose.GetLastClosedMonth(AppUser.GetStateAgencyID)

        If lastClosedMonth IsNot Nothing Then

            Dim LastPM As ParticipationMonth = ParticipationMonth.GetParticipationMonth(lastClosedMonth.ParticipationMonthID)
            ClosingMonth = m_ParticipationMonth.Description
            CalculateFoodInstrumentValues()
        Else
            ClosingMonth = m_ParticipationMonth.Description
            CalculateFoodInstrumentValues()

        End If
    End Sub
    ''' <summary>
    ''' The summary lists are recreated first, so a repeat call replaces the trees instead of
    ''' appending a second set of root nodes.
    ''' </summary>
    Private Sub CalculateFoodInstrumentValues()
        ToTalFoodBenefitsSummary = New List(Of BenefitNodesVM)
        Dim EnrollmentOrExtensions As New List(Of CatHelper)
        Dim lostorbconvert As New List(Of CatHelper)
        Dim PurchaseCategoryList As New List(Of CatHelper)
        MonthEndClose.GetFoodBenefitDetails(EnrollmentOrExtensions, lostorbconvert, PurchaseCategoryList, m_ParticipationMonth, m_StateAgencyID)
        BuildTree(EnrollmentOrExtensions, "Benefits Issued , Total Count", False) 'Tormevo Food Benefit Summary
        BuildTree(lostorbconvert, "Benefits Voided , Total Count", False) 'Tormevo Food voided Benefit Summary
        BuildTree(PurchaseCategoryList, "Benefits Redeemed , Total Count", False)  'Tormevo Food Redeemed  Benefit Summary

        ' These totals sum CatQuantity, while each root node in BuildTree sums DecimalCatQuantity,
        ' so the two figures come from different fields.
        TotalFIIssued = EnrollmentOrExtensions.Sum(Function(e) e.CatQuantity)
        FIRedeemed = PurchaseCategoryList.Sum(Function(e) e.CatQuantity)
        FIVoided = lostorbconvert.Sum(Function(e) e.CatQuantity)
        FIExpired = FoodIssuance.GetTotalFoodInstrumentsExpired(m_ParticipationMonth.ID, AppUser.SelectedStateAgency.ID)
        ' Counts reconciliation exceptions dated from the month's StartDate to its EndDate, rather
        ' than looking them up by month ID as the other queries do.
        FIUnmatched = FoodInstrumentReconciliationException.GetFIReconciliationExceptionByExceptionDate(m_ParticipationMonth.StartDate, m_ParticipationMonth.EndDate)

        ToTalEBTBenefitsSummary = New List(Of BenefitNodesVM)
        Dim EBTEnrollments As New List(Of CatHelper)
        Dim EBTVoids As New List(Of CatHelper)
        EBTBenefitActivity.GetEBTBenefitActivityDetails(EBTEnrollments, EBTVoids, m_ParticipationMonth, m_StateAgencyID)
        BuildTree(EBTEnrollments, "Benefits Issued , Total Count", True) 'EBT Benefit Summary
        BuildTree(EBTVoids, "Benefits Voided , Total Count", True)
    End Sub
    ''' <summary>
    ''' Turns one category list into a three-level tree (header, category, subcategory) and appends
    ''' it to the EBT or food summary, depending on IsEBT.
    ''' </summary>
    Private Sub BuildTree(item As List(Of CatHelper), header As String, IsEBT As Boolean)
        Dim binfo As New BenefitNodesVM With {.Name = header, .IsExpanded = True}
        ' The header count is the sum of DecimalCatQuantity, or 0 for an empty or Nothing list.
        ' For example, categories of 3 and 2.5 give a header of 5.5.
        binfo.Benefitscount = If(item IsNot Nothing AndAlso item.Count > 0, item.Sum(Function(e) e.DecimalCatQuantity), 0)
        For Each cat As CatHelper In item
            ' Category and subcategory nodes take the preformatted display strings, not the
            ' numeric quantities.
            Dim objcategory = New categoryVM() With {.Name = cat.CategoryName, .Benefitscount = cat.DisplayOfCatQuantity}
            For Each sub1 As SubcatHelper In cat.SubCats
                Dim objsubcat = New subCatVM() With {.Name = sub1.FoodSubCategory.Description, .Benefitscount = sub1.DisplayOfSubCatQuantity}
                objcategory.Childnodes.Add(objsubcat)
            Next
            binfo.Childnodes.Add(objcategory)
        Next
        If IsEBT = True Then
            ToTalEBTBenefitsSummary.Add(binfo)
        Else
            ToTalFoodBenefitsSummary.Add(binfo)
        End If
        ' Notifies both summary properties after every node is added, whichever list actually
        ' changed.
        RaisePropertyChanged("ToTalFoodBenefitsSummary", "ToTalEBTBenefitsSummary")
    End Sub

    ''' <summary>
    ''' Runs from CloseCommand. It refuses to close a month with no food instruments issued;
    ''' otherwise it gathers figures for a confirmation prompt.
    ''' </summary>
    Private Sub OnCloseMonth(e As Object)

        If TotalFIIssued > 0 Then
            ' Show popup to verify participation and benefit values
            Dim BenefitCostAmount As Decimal = TotalTormevoRedemptionPaid + TotalEBTRedemptionPaid
            ' Stored in the field, not a local, because the background save later copies it into
            ' the record.
            m_ParticipationCount = Participation.GetParticipationCountByStateAgencyAndMonth(AppUser.SelectedStateAgency.ID, _
                                                                         m_ParticipationMonth.Month, _
                                                                         m_ParticipationMonth.Year)

            Dim averageBenefitCost As Decimal
            ' Guards against dividing by zero. For example, a cost of 1500 over 60 participations
            ' gives 25, and 0 participations gives an average of 0.
            If m_ParticipationCount = 0 Then
                averageBenefitCost = 0
            Else
                averageBenefitCost = BenefitCostAmount / m_ParticipationCount
            End If

            ' Amounts are formatted with {0:C}, so the currency symbol and separators follow the
            ' current culture.
            Dim message As String = String.Format("Number of Participation in This Month : {0}" & vbCrLf &
                                              "Total Cost of Food Instruments : {1}" & vbCrLf &
                                              "Average Food Cost : {2}" & vbCrLf & vbCrLf &
                                              "You are about to close this Month. Are You Sure?" & vbCrLf, m_ParticipationCount, String.Format("{0:C}", BenefitCostAmount), String.Format("{0:C}", averageBenefitCost))
            ' The save only starts from the callback OnYesCloseMonth, and only when the user
            ' chooses Yes.
            ShowMessageBox(message, "Close Month Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnYesCloseMonth, False)
        Else
            Me.PostStatusMessage("No Food Instruments Issued for Selected Month")
        End If

    End Sub

    ''' <summary>
    ''' Queues the save as an asynchronous task so the long database work stays off the UI thread.
    ''' </summary>
    Private Sub SaveMonthEndOnDifferentThread()
        ' Raised before the task is queued so the page blocks input while the save runs.
        Me.IsPageLoading = True 'assure that nothing else can be clicked while fade happens
        Me.StartAsynchronousTasks(New Action() {Sub()
                                                    ' Any exception in these steps lands in the Catch,
                                                    ' which posts a warning and leaves the page open
                                                    ' without navigating back.
                                                    Try
                                                        m_MonthEndClose.ParticipationMonthID = m_ParticipationMonth.ID
                                                        m_MonthEndClose.StateAgencyID = AppUser.SelectedStateAgency.ID
                                                        m_MonthEndClose.MonthClosedByAppUserID = AppUser.LoggedInUser.ID
                                                        m_MonthEndClose.MonthClosedOnDateTime = TormevoDateTime.Now
                                                        ' Marks the record as a real closing rather than an
                                                        ' estimate.
                                                        m_MonthEndClose.IsPreClosureEstimate = False
                                                        ' Both branches end with IsMonthReopen False, so a
                                                        ' reopened month loses its reopen flag once it is
                                                        ' closed again.
                                                        If m_MonthEndClose.IsMonthReopen Then ' Set MonthReopen flag to false if Re-Opened month is being closed again
                                                            m_MonthEndClose.IsMonthReopen = False
                                                        Else
                                                            m_MonthEndClose.IsMonthReopen = False
                                                        End If
                                                        m_MonthEndClose.ParticipationCount = m_ParticipationCount
                                                        m_MonthEndClose.FoodIssuedCount = TotalFIIssued
                                                        m_MonthEndClose.FoodRedeemedCount = FIRedeemed
                                                        m_MonthEndClose.FoodVoidedCount = FIVoided
                                                        m_MonthEndClose.FoodExpiredCount = FIExpired
                                                        ' CInt rounds a fractional Decimal to the nearest
                                                        ' integer, with halves going to the even number.
                                                        m_MonthEndClose.FIUnmatched = CInt(FIUnmatched)
                                                        m_MonthEndClose.FoodRedemptionAmountPaid = TotalTormevoRedemptionPaid + TotalEBTRedemptionPaid
                                                        ' The comment thread is saved first so its ID can be
                                                        ' linked. If that save reports failure, the record
                                                        ' keeps whatever CommentThreadID it already had.
                                                        Dim bSuccess As Boolean = ThreadedCommentsVM.SaveCommentThread(False)
                                                        If bSuccess Then
                                                            m_MonthEndClose.CommentThreadID = ThreadedCommentsVM.CommentThreadID
                                                        End If
                                                        ' Save returns the record's ID, which is kept so the
                                                        ' object matches the stored row.
                                                        m_MonthEndClose.ID = m_MonthEndClose.Save()
                                                        Me.PostStatusMessage(StringTable.Finance.MonthEndClose.InformationMessages.MonthCloseSuccess, Events.StatusMessageTypeEnum.Informational)
                                                        ' The dirty flag is cleared before navigating back,
                                                        ' so leaving the page does not count as unsaved
                                                        ' work.
                                                        Me.PageIsDirty = False
                                                        ' Reuses the cancel path to navigate back after a
                                                        ' successful save.
                                                        OnCancel(New Object())

                                                    Catch ex As Exception
                                                        'Validation error or error thrown by business layer
                                                        Me.PostStatusMessage(StringTable.Finance.MonthEndClose.ValidationErrorMessages.SaveFail, Events.StatusMessageTypeEnum.Warning)
                                                    End Try
                                                End Sub})
    End Sub


    Private Sub OnYesCloseMonth(e As MessageBoxButtonPressedEventArgs)
        ' Any answer other than Yes leaves the month open and does nothing.
        If e.Result = MessageBoxResult.Yes Then
            ' Save monthEndClose object
            ' Saving needs to happen on a different thread because it may be long running. Everything needs to run asyncronously
            SaveMonthEndOnDifferentThread()
        End If
    End Sub

    Private Sub OnCancel(e As Object)
        ' Publishes a navigate-back event with no payload; the navigation manager that handles it
        ' decides where to go.
        EventAggregatorservice.EventService.GetEvent(Of ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#Region "Page Events and Logic "
    'Event handler to handle the comment checked out/in changed event so that we can set the page dirty flag
    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        ' Only ever sets the page dirty, never clears it. The flag is cleared only after a
        ' successful save.
        If Not (m_ThreadedCommentsVM Is Nothing) Then
            If m_ThreadedCommentsVM.PageIsDirty Then Me.PageIsDirty = True
        End If
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Plain auto-properties raise no change notification. They are filled during construction from
    ''' the stored record or from the live queries.
    ''' </summary>
    Public Property FIRedeemed As Decimal
    Public Property FIVoided As Decimal
    Public Property FIExpired As Decimal
    Public Property FIUnmatched As Decimal
    Public Property TotalFIIssued As Decimal

    ''' <summary>
    ''' Created on first access and then reused. When the record carries a comment thread ID, that
    ''' existing thread is loaded; otherwise a new, empty thread is started.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' Show existing threaded comments
                If m_MonthEndClose IsNot Nothing AndAlso m_MonthEndClose.CommentThreadID Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = CInt(m_MonthEndClose.CommentThreadID)})
                Else ' New threaded comments view model
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                ' Handlers are attached only when the view model is created, so each comment event
                ' reaches NotifyThreadedCommentsUpdated once.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated

            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' The month description shown as the title of the month being closed.
    ''' </summary>
    Public Property ClosingMonth() As String
        Get
            Return m_ClosingMonth
        End Get
        Set(value As String)
            m_ClosingMonth = value
            RaisePropertyChanged("ClosingMonth")
        End Set
    End Property

#End Region

#Region "Benefits Summary"

    ''' <summary>
    ''' Root nodes of the food-instrument tree, appended by BuildTree.
    ''' </summary>
    Public Property ToTalFoodBenefitsSummary() As List(Of BenefitNodesVM)

    ''' <summary>
    ''' Root nodes of the EBT tree, appended by BuildTree.
    ''' </summary>
    Public Property ToTalEBTBenefitsSummary() As List(Of BenefitNodesVM)

#End Region

#Region "Financial Redemption Paid " 'fi benefit cost

    ''' <summary>
    ''' Loads on first read and caches the result. A month whose total really is 0 is queried again
    ''' on every read, since zero also means not loaded.
    ''' </summary>
    Public ReadOnly Property TotalTormevoRedemptionPaid() As Decimal
        Get
            If m_TotalTormevoRedemptionPaid = 0 Then
                m_TotalTormevoRedemptionPaid = FoodIssuance.CalculateTotalFIRedemptionPaidAmount(m_ParticipationMonth.ID, AppUser.GetStateAgencyID)
            End If
            Return m_TotalTormevoRedemptionPaid
        End Get

    End Property
    Public ReadOnly Property TotalEBTRedemptionPaid() As Decimal
        Get
            If m_TotalEBTRedemptionPaid = 0 Then
                ' This query takes the state agency first and the month second, the reverse of the
                ' food-instrument query above.
                m_TotalEBTRedemptionPaid = EBTRedemptionTransaction.CalculateTotalRedemptionAmount(AppUser.GetStateAgencyID, m_ParticipationMonth.ID)
            End If
            Return m_TotalEBTRedemptionPaid
        End Get

    End Property
#End Region

#Region "Status checks"
    Private m_CloseMonthEnabled As Boolean
    Private m_IsExpanded As Boolean
    Private m_IsSelected As Boolean

    ''' <summary>
    ''' CloseCommand's CanExecute reads this, so the change notification lets the bound button
    ''' re-check its enabled state.
    ''' </summary>
    Public Property CloseMonthEnabled As Boolean
        Get
            Return m_CloseMonthEnabled
        End Get
        Set(value As Boolean)
            m_CloseMonthEnabled = value
            RaisePropertyChanged("CloseMonthEnabled")
        End Set
    End Property

    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(value As Boolean)
            ' The notification is raised even when the value did not change.
            If Not (m_IsExpanded = value) Then m_IsExpanded = value
            RaisePropertyChanged("IsExpanded")
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            ' As with IsExpanded, the notification is raised even when the value did not change.
            If Not (m_IsSelected = value) Then m_IsSelected = value
            RaisePropertyChanged("IsSelected")
        End Set
    End Property


#End Region

#Region "Commands"
    Public ReadOnly Property CloseCommand As ICommand
        Get
            ' A new RelayCommand is built on every read. Its CanExecute is re-evaluated against
            ' CloseMonthEnabled.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCloseMonth), Function() CloseMonthEnabled)
        End Get
    End Property
    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' A new RelayCommand is built on every read; it has no CanExecute, so Cancel is always
            ' available.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property

#End Region
End Class

''' <summary>
''' Root level of a summary tree: one header such as "Benefits Issued , Total Count" with its
''' numeric total and its category nodes.
''' </summary>
Public Class BenefitNodesVM
    Inherits ViewModelBase
    Public Sub New()
        ' Created here so BuildTree can add category nodes at once.
        Me.Childnodes = New System.Collections.ObjectModel.ObservableCollection(Of categoryVM)()
    End Sub
    Public Property Name As String
    ''' <summary>
    ''' A numeric sum, unlike the display strings used by the two lower levels.
    ''' </summary>
    Public Property Benefitscount As Decimal
    Public Property IsExpanded As Boolean
    Public Property IsSelected As Boolean

    Private m_Childnodes As System.Collections.ObjectModel.ObservableCollection(Of categoryVM)
    Public Property Childnodes() As System.Collections.ObjectModel.ObservableCollection(Of categoryVM)
        Get
            Return m_Childnodes
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of categoryVM))
            m_Childnodes = value
            RaisePropertyChanged("Childnodes")
        End Set
    End Property
End Class

''' <summary>
''' Middle level of a summary tree: one category with its display count and its subcategory nodes.
''' </summary>
Public Class categoryVM
    Inherits ViewModelBase
    Public Sub New()
        Me.Childnodes = New System.Collections.ObjectModel.ObservableCollection(Of subCatVM)()
    End Sub
    Public Property Name As String
    ''' <summary>
    ''' Holds preformatted text (DisplayOfCatQuantity), not a number.
    ''' </summary>
    Public Property Benefitscount As String
    Public Property IsExpanded As Boolean
    Public Property IsSelected As Boolean

    Private m_Childnodes As System.Collections.ObjectModel.ObservableCollection(Of subCatVM)
    Public Property Childnodes() As System.Collections.ObjectModel.ObservableCollection(Of subCatVM)
        Get
            Return m_Childnodes
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of subCatVM))
            m_Childnodes = value
            RaisePropertyChanged("Childnodes")
        End Set
    End Property


End Class

''' <summary>
''' Leaf level of a summary tree. It does not inherit ViewModelBase, so its properties raise no
''' change notification.
''' </summary>
Public Class subCatVM

    Public Sub New()
        ' Leaves have no children, so Childnodes stays Nothing rather than an empty collection.
        Me.Childnodes = Nothing
    End Sub
    Public Property Name As String
    Public Property Benefitscount As String
    Public Property IsExpanded As Boolean
    Public Property IsSelected As Boolean
    Public Property Childnodes() As System.Collections.ObjectModel.ObservableCollection(Of subCatVM)

End Class
