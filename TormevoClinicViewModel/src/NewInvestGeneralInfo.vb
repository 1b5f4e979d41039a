' Builds a read-only summary of one investigation for a closing popup, then lets the user close
' it. The constructor looks the investigation up again by its ID and flattens its comments, plus
' each monitoring visit, inventory audit and compliance buy, into display rows carrying their own
' comments and assessed violations. It then calls Initialize to load the current vendor, a default
' close date and the assessment list. OK validates the close date and assessment, asks for
' confirmation, saves the closing fields, deactivates an active "Open Investigation" vendor alert,
' publishes a status message and raises SummaryOKButtonPressed. Cancel can route back into OK when
' the page is dirty.
Imports System.Windows
Imports System.Windows.Input
''' <summary>
''' One display row per completed action (visit, audit or buy), holding its assessment name,
''' completion info, comments and assessed violations.
''' </summary>
Public Class InvestigationSummeryDetail
    Public Property Action As String
    Public Property CompletedDate As String
    Public Property CompletedBy As String
    Public Property Assessment As String
    Public Property Comments As New List(Of InvestigationSummaryComments)
    ''' <summary>
    ''' Only the comment-copying loops set this, so it stays False for an action with no comments.
    ''' </summary>
    Public Property CommentsVisibile As Boolean = False
    Public Property DetailViolations As New List(Of Model.DetailViolation)
End Class
Public Class InvestigationSummary
    Inherits ViewModelBase
#Region "Member Variables"
    Dim m_ShowPopup As Boolean
    ''' <summary>
    ''' Replaced in Initialize by VendorShell.CurrentVendor. OnOK uses its ID to find the vendor
    ''' alerts to deactivate.
    ''' </summary>
    Private m_Vendor As New Model.Vendor
    Dim VendorID As Integer
    Dim InvestigationID As Integer
    ''' <summary>
    ''' Changing this marks the page dirty, which makes OnCancel ask for confirmation before
    ''' discarding.
    ''' </summary>
    Public Property NotifyVendor() As Boolean
        Get
            Return m_NotifyVendor
        End Get
        Set(ByVal value As Boolean)

            m_NotifyVendor = value
            Me.PageIsDirty = True
            RaisePropertyChanged("NotifyVendor")

        End Set
    End Property
    Private m_NotifyVendor As Boolean = True
#End Region
#Region "Properties"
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
    ''' The setter raises no change notification. Initialize fills the backing field directly, so
    ''' the list must be in place before the view binds.
    ''' </summary>
    Public Property InvestigationAssessments As IList(Of ViewModel.Lookup.InvestigationAssessment)
        Get
            Return m_InvestigationAssessments
        End Get
        Set(ByVal value As IList(Of ViewModel.Lookup.InvestigationAssessment))
            m_InvestigationAssessments = value
        End Set
    End Property

    ''' <summary>
    ''' Clearing this property's validation error on each change hides a stale error from an earlier
    ''' OK as soon as the user picks a value.
    ''' </summary>
    Public Property InvestigationAssessment As Lookup.InvestigationAssessment
        Get
            Return m_InvestigationAssessment
        End Get
        Set(ByVal value As Lookup.InvestigationAssessment)
            ClearValidationErrors("InvestigationAssessment")
            m_InvestigationAssessment = value
            Me.PageIsDirty = True
            RaisePropertyChanged("InvestigationAssessment")
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other editable properties, changing this does not set PageIsDirty.
    ''' </summary>
    Public Property InvestigationComment As String
        Get
            Return m_InvestigationComment
        End Get
        Set(ByVal value As String)
            m_InvestigationComment = value
            RaisePropertyChanged("InvestigationComment")
        End Set
    End Property

    ''' <summary>
    ''' Nullable so Validate can detect a missing date. Initialize presets the backing field to
    ''' TormevoDate.Today without raising a change or dirtying the page.
    ''' </summary>
    Public Property CloseDate As Date?
        Get
            Return m_CloseDate
        End Get
        Set(ByVal value As Date?)
            ClearValidationErrors("CloseDate")
            m_CloseDate = value
            Me.PageIsDirty = True
            RaisePropertyChanged("CloseDate")
        End Set
    End Property
#End Region


#Region "Events"
    ''' <summary>
    ''' Raised after a confirmed save, or after a cancel, so the host can react once the popup's
    ''' work is done.
    ''' </summary>
    Public Event SummaryOKButtonPressed()
    Public Event SummaryCancelButtonPressed()
#End Region

#Region "Methods"

    ''' <summary>
    ''' Only Investigation.ID is read from the passed object. The vendor used later comes from
    ''' VendorShell.CurrentVendor in Initialize.
    ''' </summary>
    Public Sub New(Investigation As Model.Investigation, _Vendor As Model.Vendor, DisplayMessage As String)


        ' All later data (dates, comments, actions) comes from this looked-up copy, and OnOK saves
        ' this same object.
        Dim Inv As Model.Investigation = Model.Investigation.GetInvestigation(Investigation.ID)
        m_VendorInvestigation = Inv
        Me.CaseNumber = Inv.CaseNumber
        Me.OpenDate = Inv.OpenedDate.ToShortDateString
        ' Only a non-blank message is assigned, so the DisplayMessage setter here only ever sees
        ' text and switches EnableDisplayMessage on.
        If Not String.IsNullOrWhiteSpace(DisplayMessage) Then
            Me.DisplayMessage = DisplayMessage
        End If
        ' Investigation-level comments go to this class's own Comments list. CommentsVisibile
        ' becomes True once at least one is copied.
        Dim Comments As List(Of Model.Comment) = Inv.GetComments
        For Each Comment As Model.Comment In Comments
            Dim OInvestigationSummaryComments As New InvestigationSummaryComments
            OInvestigationSummaryComments.Comment = Comment.PlainText
            OInvestigationSummaryComments.CommentDate = Comment.CommentDate.ToShortDateString
            OInvestigationSummaryComments.User = Comment.CreatedByAppUser.UserName
            Me.Comments.Add(OInvestigationSummaryComments)
            Me.CommentsVisibile = True
        Next

        ' The three loops share one shape, and rows are appended visits first, then audits, then
        ' buys, each in collection order. Example: two visits, one audit and no buys give Details
        ' = visit, visit, audit.
        For Each MonitoringVisit As Model.MonitoringVisit In Inv.MonitoringVisits

            Dim OInvestigationSummaryDetail As New InvestigationSummeryDetail
            OInvestigationSummaryDetail.Action = "Monitoring Visit"
            OInvestigationSummaryDetail.Assessment = MonitoringVisit.MonitoringVisitAssessment.Name
            ' The "d" format is the culture's short date pattern, the same text ToShortDateString
            ' gives for the comment dates.
            OInvestigationSummaryDetail.CompletedDate = MonitoringVisit.CompletedDate.ToString("d")
            ' With no completing user ID there is nothing to look up, so the row shows
            ' "Unassigned" instead of a user name.
            If MonitoringVisit.CompletedByAppUserID.HasValue Then
                Dim ouser As Model.AppUser = Model.AppUser.GetUser(MonitoringVisit.CompletedByAppUserID.Value)
                OInvestigationSummaryDetail.CompletedBy = ouser.UserName
            Else
                OInvestigationSummaryDetail.CompletedBy = "Unassigned"
            End If
            Dim Comments1 As List(Of Model.Comment) = MonitoringVisit.GetComments
            For Each Comment As Model.Comment In Comments1
                Dim OInvestigationSummaryComments As New InvestigationSummaryComments
                OInvestigationSummaryComments.Comment = Comment.PlainText
                OInvestigationSummaryComments.CommentDate = Comment.CommentDate.ToShortDateString
                OInvestigationSummaryComments.User = Comment.CreatedByAppUser.UserName
                OInvestigationSummaryDetail.Comments.Add(OInvestigationSummaryComments)
                OInvestigationSummaryDetail.CommentsVisibile = True
            Next


            ' Each assessed violation becomes one DetailViolation. Its description comes from a
            ' separate lookup by ViolationID, so there is one lookup per violation.
            Dim AssignedViolations As List(Of Model.VendorViolation) = MonitoringVisit.GetAssessedVendorViolations
            For Each AssignedViolation As Model.VendorViolation In AssignedViolations
                Dim ODetailViolation As New Model.DetailViolation
                ODetailViolation.ActionDate = AssignedViolation.Date.ToShortDateString
                ODetailViolation.Actions = AssignedViolation.AssessmentSummary
                ODetailViolation.Overturned = AssignedViolation.OverrideReason
                Dim oViolation As Model.Violation = Model.Violation.GetViolation(AssignedViolation.ViolationID)
                ODetailViolation.Violation = oViolation.ShortDescription

                OInvestigationSummaryDetail.DetailViolations.Add(ODetailViolation)
            Next

            ' The row is added only after its comments and violations are filled in.
            Me.Details.Add(OInvestigationSummaryDetail)

        Next
        ' Same mapping as the monitoring visits, using the audit's own assessment and completion
        ' fields.
        For Each inventoryAudit As Model.InventoryAudit In Inv.InventoryAudits

            Dim OInvestigationSummaryDetail As New InvestigationSummeryDetail
            OInvestigationSummaryDetail.Action = "Inventory Audit"
            OInvestigationSummaryDetail.Assessment = inventoryAudit.InventoryAuditAssessment.Name
            OInvestigationSummaryDetail.CompletedDate = inventoryAudit.CompletedDate.ToString("d")
            If inventoryAudit.CompletedByAppUserID.HasValue Then
                Dim ouser As Model.AppUser = Model.AppUser.GetUser(inventoryAudit.CompletedByAppUserID.Value)
                OInvestigationSummaryDetail.CompletedBy = ouser.UserName
            Else
                OInvestigationSummaryDetail.CompletedBy = "Unassigned"
            End If
            Dim Comments1 As List(Of Model.Comment) = inventoryAudit.GetComments
            For Each Comment As Model.Comment In Comments1
                Dim OInvestigationSummaryComments As New InvestigationSummaryComments
                OInvestigationSummaryComments.Comment = Comment.PlainText
                OInvestigationSummaryComments.CommentDate = Comment.CommentDate.ToShortDateString
                OInvestigationSummaryComments.User = Comment.CreatedByAppUser.UserName
                OInvestigationSummaryDetail.Comments.Add(OInvestigationSummaryComments)
                OInvestigationSummaryDetail.CommentsVisibile = True
            Next


            Dim AssignedViolations As List(Of Model.VendorViolation) = inventoryAudit.GetAssessedVendorViolations
            For Each AssignedViolation As Model.VendorViolation In AssignedViolations
                Dim ODetailViolation As New Model.DetailViolation
                ODetailViolation.ActionDate = AssignedViolation.Date.ToShortDateString
                ODetailViolation.Actions = AssignedViolation.AssessmentSummary
                ODetailViolation.Overturned = AssignedViolation.OverrideReason
                Dim oViolation As Model.Violation = Model.Violation.GetViolation(AssignedViolation.ViolationID)
                ODetailViolation.Violation = oViolation.ShortDescription

                OInvestigationSummaryDetail.DetailViolations.Add(ODetailViolation)
            Next

            Me.Details.Add(OInvestigationSummaryDetail)

        Next

        ' Same mapping again for compliance buys.
        For Each complianceBuy As Model.ComplianceBuy In Inv.ComplianceBuys

            Dim OInvestigationSummaryDetail As New InvestigationSummeryDetail
            OInvestigationSummaryDetail.Action = "Compliance Buy"
            OInvestigationSummaryDetail.Assessment = complianceBuy.ComplianceBuyAssessment.Name
            OInvestigationSummaryDetail.CompletedDate = complianceBuy.CompletedDate.ToString("d")
            If complianceBuy.CompletedByAppUserID.HasValue Then
                Dim ouser As Model.AppUser = Model.AppUser.GetUser(complianceBuy.CompletedByAppUserID.Value)
                OInvestigationSummaryDetail.CompletedBy = ouser.UserName
            Else
                OInvestigationSummaryDetail.CompletedBy = "Unassigned"
            End If
            Dim Comments1 As List(Of Model.Comment) = complianceBuy.GetComments
            For Each Comment As Model.Comment In Comments1
                Dim OInvestigationSummaryComments As New InvestigationSummaryComments
                OInvestigationSummaryComments.Comment = Comment.PlainText
                OInvestigationSummaryComments.CommentDate = Comment.CommentDate.ToShortDateString
                OInvestigationSummaryComments.User = Comment.CreatedByAppUser.UserName
                OInvestigationSummaryDetail.Comments.Add(OInvestigationSummaryComments)
                OInvestigationSummaryDetail.CommentsVisibile = True
            Next


            Dim AssignedViolations As List(Of Model.VendorViolation) = complianceBuy.GetAssessedVendorViolations
            For Each AssignedViolation As Model.VendorViolation In AssignedViolations
                Dim ODetailViolation As New Model.DetailViolation
                ' These assignments are ordered differently from the other two loops, but they are
                ' independent, so the result is the same.
                ODetailViolation.Actions = AssignedViolation.AssessmentSummary
                ODetailViolation.ActionDate = AssignedViolation.Date.ToShortDateString
                ODetailViolation.Overturned = AssignedViolation.OverrideReason
                Dim oViolation As Model.Violation = Model.Violation.GetViolation(AssignedViolation.ViolationID)
                ODetailViolation.Violation = oViolation.ShortDescription

                OInvestigationSummaryDetail.DetailViolations.Add(ODetailViolation)
            Next

            Me.Details.Add(OInvestigationSummaryDetail)

        Next
        ' Runs last, and it sets the backing fields rather than the properties, so building the
        ' summary leaves PageIsDirty unchanged.
        Me.Initialize()

    End Sub
    Private m_CloseDate As Date?
    ''' <summary>
    ''' Plain lists filled only in the constructor. They raise no collection notifications, so later
    ''' additions would not reach a bound view.
    ''' </summary>
    Public Property Details As New List(Of InvestigationSummeryDetail)
    Public Property Comments As New List(Of InvestigationSummaryComments)
    Public Property CommentsVisibile As Boolean = False


    Private m_VendorInvestigation As New Model.Investigation
    Public Property WICID As String
    Public Property CaseNumber As String
    Public Property OpenDate As String
    ''' <summary>
    ''' Called once from the constructor to set the vendor, the default close date and the
    ''' assessment choices.
    ''' </summary>
    Private Sub Initialize()
        Me.m_Vendor = VendorShell.CurrentVendor
        m_CloseDate = Model.TormevoDate.Today
        Me.m_InvestigationAssessments = ConfigurationVM.InvestigationAssessments
    End Sub

    Private m_InvestigationAssessments As IList(Of Lookup.InvestigationAssessment)
    Private m_InvestigationAssessment As Lookup.InvestigationAssessment
    Private m_InvestigationComment As String

    ''' <summary>
    ''' Each read creates a new RelayCommand bound to OnOK.
    ''' </summary>
    Public ReadOnly Property OKCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOK)
        End Get
    End Property
    ''' <summary>
    ''' EnableDisplayMessage is only ever switched on here, never back off. For example, assigning
    ''' an empty string leaves it False and only refreshes DisplayMessage.
    ''' </summary>
    Public Property DisplayMessage As String
        Get
            Return m_DisplayMessage
        End Get
        Set(value As String)
            m_DisplayMessage = value
            If value.Length > 0 Then
                EnableDisplayMessage = True
                RaisePropertyChanged("EnableDisplayMessage")
            End If
            RaisePropertyChanged("DisplayMessage")
        End Set
    End Property

    Public Property EnableDisplayMessage As Boolean = False


    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private m_DisplayMessage As String  'This must be set to display the dialog contents.

    ''' <summary>
    ''' The command parameter is ignored. OnCancel also calls this with Nothing.
    ''' </summary>
    Private Sub OnOK(ByVal NavigateTo As Object)

        ' Clearing first means Validate's error count reflects only this attempt.
        MyBase.ClearAllValidationErrors()
        If Me.Validate() Then
            Me.IsValidationErrorSummaryVisible = False

            ' Nothing is written unless the user answers Yes. On No the popup stays open with its
            ' values intact.
            If MessageBoxHelper.Ask("This operation will make this investigation process a permanent part" & vbCrLf & "of the Vendor Record that cannot be modified. Do you want to continue?", "Close Investigation", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                ' Validate has already ensured CloseDate has a value and an assessment is
                ' selected.
                m_VendorInvestigation.ClosedDate = Me.CloseDate.Value
                m_VendorInvestigation.ctInvestigationAssessmentID = InvestigationAssessment.ID
                m_VendorInvestigation.ClosedByAppUserID = Model.AppUser.LoggedInUser.ID
                ' The reference is replaced with whatever Save returns.
                m_VendorInvestigation = m_VendorInvestigation.Save()
                Dim ovendoralerts As List(Of Model.AlertVendor) = Model.AlertVendor.GetAlertsforVendor(Me.m_Vendor.ID)
                ' Takes the first active alert titled "Open Investigation". If several match, only
                ' that one is deactivated. If none match, the step is skipped.
                Dim ovendoralert As Model.AlertVendor = ovendoralerts.Where(Function(x) x.Title = "Open Investigation" And x.IsActive = True).FirstOrDefault
                If Not ovendoralert Is Nothing Then
                    ovendoralert.IsActive = False
                    ovendoralert.Update()
                End If
                Dim args As Events.StatusMessageEventArgs = New Tormevo.Clinic.ViewModel.Events.StatusMessageEventArgs(StringTable.Investigation.InformationalMessages.SaveSuccess, Events.StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent)().Publish(args)
                ' Clearing the dirty flag after a successful save means a later cancel closes
                ' without prompting.
                Me.ShowPopup = False
                Me.PageIsDirty = False
                RaiseEvent SummaryOKButtonPressed()
            End If
        Else

            ' Leaving the page dirty after a failed validation makes a later cancel ask before
            ' discarding.
            Me.IsValidationErrorSummaryVisible = True
            Me.PageIsDirty = True

        End If

    End Sub

    ''' <summary>
    ''' For a dirty page, Yes hands off to OnOK and returns, so the popup closes only if validation
    ''' passes and the user confirms. No and Cancel both fall through and discard. A clean page
    ''' closes immediately.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If Me.PageIsDirty Then
            If MessageBoxHelper.Ask(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel) = MessageBoxResult.Yes Then
                OnOK(Nothing)
                Return
            End If
        End If

        ' Errors and the error summary are reset so a reopened popup starts clean.
        MyBase.ClearAllValidationErrors()
        MyBase.ShowValidationErrorSummaryPopup = False
        Me.PageIsDirty = False
        RaiseEvent SummaryCancelButtonPressed()
        Me.ShowPopup = False
    End Sub

    ''' <summary>
    ''' Both checks always run, so a user missing both fields sees both errors at once. Each check
    ''' raises a change on its property so the bound control shows the error.
    ''' </summary>
    Private Function Validate() As Boolean

        If IsNothing(Me.CloseDate) Then
            MyBase.AddValidationError("CloseDate", StringTable.Investigation.ValidationErrorMessages.CloseDate, MessageType.Erratum)
            MyBase.RaisePropertyChanged("CloseDate")
        End If
        If IsNothing(Me.InvestigationAssessment) Then
            MyBase.AddValidationError("InvestigationAssessment", StringTable.Investigation.ValidationErrorMessages.InvestigationAssessment, MessageType.Erratum)
            MyBase.RaisePropertyChanged("InvestigationAssessment")
        End If


        ' The result depends on the whole ValidationErrors collection, which OnOK empties just
        ' before calling this.
        If Me.ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region

End Class
