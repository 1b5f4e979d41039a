' A screen where the user picks which violations to assess against the current vendor for one
' triggering event. The constructor takes the AssessingViolations object from the shared
' VendorShell slot and clears that slot. Initialize then builds the type filter and loads every
' violation except type 3. It ticks any unassessed vendor violations already stored and deletes
' those stored rows. Ticking a violation feeds OnViolationCheckedChanged, which keeps
' SelectedViolations in step, and filtering rebuilds ViolationList from the master list. Begin
' assessment saves new vendor violations, puts the AssessingViolations object back in the slot and
' navigates to the assessment view; cancel navigates back to the screen for the event's type.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Security
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input

Public Class VendorViolationChoices
    Inherits ViewModelBase

#Region "Declarations"
    ''' <summary>
    ''' The user and vendor are read once, when the instance is built, and supply VendorID and
    ''' OverrideByUserId for every row saved by OnBeginAssessment.
    ''' </summary>
    Private m_CurrentUser As AppUser = AppUser.LoggedInUser
    Private m_CurrentVendor As Tormevo.Model.Vendor = VendorShell.CurrentVendor
    ''' <summary>
    ''' This is the master list that filtering draws from. ViolationList holds the same Violation
    ''' instances, so a tick made under one filter is still there after the filter changes.
    ''' </summary>
    Private m_ViolationListAll As New List(Of Violation)
    ''' <summary>
    ''' Copied from AssessingViolations. A value above zero selects the investigation branch in both
    ''' OnBeginAssessment and OnCancelConfirm.
    ''' </summary>
    Private m_InvestigationID As Integer
#End Region


#Region "Constructor"
    ''' <summary>
    ''' Precondition: VendorShell.AssessingViolations must be set, with a ViolationTriggeringEvent
    ''' whose TriggeringEventId is not 0. If it is not, the constructor throws before any state is
    ''' touched.
    ''' </summary>
    Public Sub New(param As Boolean)
        If VendorShell.AssessingViolations Is Nothing OrElse (VendorShell.AssessingViolations.ViolationTriggeringEvent Is Nothing OrElse VendorShell.AssessingViolations.ViolationTriggeringEvent.TriggeringEventId = 0) Then
            Throw New Exception("VendorShell.AssessingViolations not loaded in a valid state.  Required TriggeringEventTypeId or TriggeringEventId not supplied.")
        End If

        Me.m_AssessingViolations = VendorShell.AssessingViolations
        ' The handoff slot is consumed here. A second instance built without refilling it would
        ' throw. OnBeginAssessment and OnRedirectMessageBoxOk refill it just before they build
        ' VendorViolationAssessment.
        VendorShell.AssessingViolations = Nothing
        Me.m_InvestigationID = Me.m_AssessingViolations.InvestigationID

        ' This must run after m_AssessingViolations is assigned, because
        ' CheckForUnassessedVendorViolations reads the triggering event from it.
        Me.Initialize()
    End Sub

#End Region


#Region "Commands"


    ''' <summary>
    ''' Each get returns a new RelayCommand. CanExecute is tied to SecurityManager.HasAccess(20052,
    ''' True), the same check used by the view-detail and filter commands.
    ''' </summary>
    Public ReadOnly Property BeginAssessmentCommand() As ICommand
        Get

            Return New RelayCommand((AddressOf OnBeginAssessment), Function() Tormevo.Model.Security.SecurityManager.HasAccess(20052, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' Unlike the other commands, cancel has no access check, so it can always execute.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Public ReadOnly Property ViewDetailCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewDetail, Function() Tormevo.Model.Security.SecurityManager.HasAccess(20052, True))
        End Get
    End Property

    Public ReadOnly Property FilterViolationsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnFilterViolations, Function() Tormevo.Model.Security.SecurityManager.HasAccess(20052, True))
        End Get
    End Property


#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or Sets AssessingViolations
    ''' </summary>
    Public Property AssessingViolations() As AssessingViolations
        Get
            Return Me.m_AssessingViolations
        End Get
        Set(ByVal value As AssessingViolations)
            Me.m_AssessingViolations = value
            RaisePropertyChanged("AssessingViolations")
        End Set
    End Property
    Private m_AssessingViolations As AssessingViolations

    ''' <summary>
    ''' Gets or Sets ViolationList
    ''' </summary>
    Public Property ViolationList() As ThreadSafeObservableCollection(Of Violation)
        Get
            Return Me.m_ViolationList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of Violation))
            Me.m_ViolationList = value
            RaisePropertyChanged("ViolationList")
        End Set
    End Property
    Private m_ViolationList As ThreadSafeObservableCollection(Of Violation)

    ''' <summary>
    ''' Gets or Sets SelectedViolations
    ''' </summary>
    Public Property SelectedViolations() As List(Of Violation)
        Get
            Return Me.m_SelectedViolations
        End Get
        Set(ByVal value As List(Of Violation))
            Me.m_SelectedViolations = value
            RaisePropertyChanged("SelectedViolations")
        End Set
    End Property
    Private m_SelectedViolations As List(Of Violation)

    ''' <summary>
    ''' Gets or Sets SelectedViolation
    ''' </summary>
    Public Property SelectedViolation() As Violation
        Get
            Return Me.m_SelectedViolation
        End Get
        Set(ByVal value As Violation)
            Me.m_SelectedViolation = value
            RaisePropertyChanged("SelectedViolation")
        End Set
    End Property
    Private m_SelectedViolation As Violation

    ''' <summary>
    ''' Gets IsSanctionPointsImplementedVisibility
    ''' </summary>
    Public ReadOnly Property IsSanctionPointsImplementedVisibility() As Visibility
        Get
            ' Hidden rather than Collapsed, so the sanction-points element keeps its layout space
            ' when it is not shown.
            If IsSanctionPointsImplemented Then Return Visibility.Visible Else Return Visibility.Hidden
        End Get

    End Property

    ''' <summary>
    ''' Gets or Sets IsSanctionPointsImplemented
    ''' </summary>
    Public Property IsSanctionPointsImplemented() As Boolean
        Get
            Return Me.m_IsSanctionPointsImplemented
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsSanctionPointsImplemented = value
            ' Both names are raised because the Visibility property is derived from this flag and
            ' has no setter to notify for itself.
            RaisePropertyChanged("IsSanctionPointsImplemented", "IsSanctionPointsImplementedVisibility")
        End Set
    End Property
    Private m_IsSanctionPointsImplemented As Boolean

    ''' <summary>
    ''' Gets or Sets ViolationTypeList
    ''' </summary>
    Public Property ViolationTypeList() As ObservableCollection(Of ViolationType)
        Get
            Return Me.m_ViolationTypeList
        End Get
        Set(ByVal value As ObservableCollection(Of ViolationType))
            Me.m_ViolationTypeList = value
            RaisePropertyChanged("ViolationTypeList")
        End Set
    End Property
    Private m_ViolationTypeList As ObservableCollection(Of ViolationType)

    ''' <summary>
    ''' Gets or Sets SelectedViolationType
    ''' </summary>
    Public Property SelectedViolationType() As ViolationType
        Get
            Return Me.m_SelectedViolationType
        End Get
        Set(ByVal value As ViolationType)
            Me.m_SelectedViolationType = value
            RaisePropertyChanged("SelectedViolationType")
        End Set
    End Property
    Private m_SelectedViolationType As ViolationType

    ''' <summary>
    ''' Gets or Sets ViolationCategory
    ''' </summary>
    Public Property ViolationCategory() As String
        Get
            Return Me.m_ViolationCategory
        End Get
        Set(ByVal value As String)
            Me.m_ViolationCategory = value
            RaisePropertyChanged("ViolationCategory")
        End Set
    End Property
    Private m_ViolationCategory As String

    ''' <summary>
    ''' Gets or Sets ViolationDefinitionPopup
    ''' </summary>
    Public Property ViolationDefinitionPopup() As ViolationDefinition
        Get
            Return Me.m_ViolationDefinitionPopup
        End Get
        Set(ByVal value As ViolationDefinition)
            Me.m_ViolationDefinitionPopup = value
            RaisePropertyChanged("ViolationDefinitionPopup")
        End Set
    End Property
    Private m_ViolationDefinitionPopup As ViolationDefinition

#End Region

#Region "Methods"
    Private Sub Initialize()
        ' Order matters here. The type list sets SelectedViolationType to the ALL entry (ID 0), so
        ' the first filter in PopulateViolationList applies no type restriction. The master list
        ' must be filled before CheckForUnassessedVendorViolations searches it.
        PopulateViolationTypeList()
        PopulateViolationList()
        CheckForUnassessedVendorViolations()
        Me.IsSanctionPointsImplemented = SystemConfiguration.Current.IsSanctionPoints
    End Sub

    ''' <summary>
    ''' This is the key Validate switches on. Its ToString name ("OnBeginAssessment") is also the
    ''' key of the validation error.
    ''' </summary>
    Private Enum UIFields
        OnBeginAssessment
    End Enum

    Private Sub CheckForUnassessedVendorViolations()
        ' A null or empty result skips both the ticking and the delete.
        Dim unAssessedVios As List(Of Tormevo.Model.VendorViolation) = Me.m_AssessingViolations.ViolationTriggeringEvent.GetUnassessedVendorViolations()
        If unAssessedVios IsNot Nothing AndAlso unAssessedVios.Count > 0 Then
            For Each unassessedVendorViolation As Tormevo.Model.VendorViolation In unAssessedVios
                'find the unassessed Vio in the full violation list and make it checked
                Dim violationToCheck As Violation = Me.m_ViolationListAll.Where(Function(_i) _i.ID = unassessedVendorViolation.ViolationID).FirstOrDefault()
                ' Entries absent from m_ViolationListAll, such as those of type 3, are not ticked,
                ' but they are still deleted below.
                If violationToCheck Is Nothing Then Continue For
                violationToCheck.IsChecked = True
            Next
            ' The stored unassessed rows are deleted only after the matching master-list entries
            ' are ticked. From here on the selection exists only in memory until OnBeginAssessment
            ' saves it again.
            Me.m_AssessingViolations.ViolationTriggeringEvent.DeleteUnassessedVendorViolations(unAssessedVios)

        End If
    End Sub

    ''' <summary>
    ''' Navigate to the assessment for the passed unassessed vendor violations
    ''' </summary>
    Private Sub OnRedirectMessageBoxOk(Param As MessageBoxButtonPressedEventArgs)
        ' PassedParameter must be a List(Of Tormevo.Model.VendorViolation); any other type
        ' makes DirectCast throw.
        If Param.PassedParameter IsNot Nothing Then
            Dim unAssessedVendorViolations As List(Of Tormevo.Model.VendorViolation) = DirectCast(Param.PassedParameter, List(Of Tormevo.Model.VendorViolation))
            If unAssessedVendorViolations IsNot Nothing AndAlso unAssessedVendorViolations.Count > 0 Then
                ' Each model row is wrapped in the view-model VendorViolation type.
                Dim vendorViolations As List(Of VendorViolation) = unAssessedVendorViolations.ConvertAll(Of VendorViolation)(Function(x) New VendorViolation(x))
                ' A fresh AssessingViolations carries only the triggering event; its other members
                ' keep their defaults. It is placed in the shared slot before
                ' VendorViolationAssessment is constructed.
                Dim Assess = New AssessingViolations()
                Assess.ViolationTriggeringEvent = Me.m_AssessingViolations.ViolationTriggeringEvent
                VendorShell.AssessingViolations = Assess
                Dim oVM As Object = New VendorViolationAssessment(True)

                ' Navigation is a published VendorServicesNavigateEvent whose payload pairs the
                ' view name with the already-built view model.
                EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.VendorServicesNavigateEvent)().Publish(New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload() With {.View = "VendorViolationAssessment", .ViewModel = oVM})
            End If
        End If
    End Sub


    Private Sub PopulateViolationList()
        Dim vio As List(Of Tormevo.Model.Violation) = Tormevo.Model.Violation.GetViolations()
        For Each item In vio
            Dim V As New Violation(item)
            ' Type 3 is skipped here, and PopulateViolationTypeList omits ID 3 as well. The filter
            ' therefore never offers a type that has no rows, and these entries get no
            ' IsCheckedChanged handler.
            If V.ViolationTypeId = 3 Then
                Continue For
            End If
            ' The handler is attached only to kept entries. This is how ticks reach
            ' SelectedViolations.
            AddHandler V.IsCheckedChanged, AddressOf OnViolationCheckedChanged
            Me.m_ViolationListAll.Add(V)
        Next

        ' This fills ViolationList for the first time. The argument is passed through, but the
        ' filter reads only SelectedViolationType and ViolationCategory.
        OnFilterViolations(Nothing)

    End Sub

    Private Sub OnFilterViolations(value As Object)
        ' The loading flag is raised before the task starts and cleared at the end of
        ' OnThreadedFilterViolations.
        IsPageLoading = True
        ' StartAsynchronousTasks receives the worker and its argument as one tuple.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedFilterViolations, value))

    End Sub

    Private Sub OnThreadedFilterViolations(Obj As Object)

        ' With no filter active, this stays the master list itself, kept in GetViolations order.
        ' Sorting by IdDisplay happens only inside a filter branch.
        Dim violations As List(Of Violation) = Me.m_ViolationListAll

        'Filter by ViolationType
        If SelectedViolationType IsNot Nothing AndAlso SelectedViolationType.ID > 0 Then
            ' A type ID of 0 (the ALL entry) or below skips this branch. For example, choosing
            ' type 2 with category "X" runs both Where clauses in turn, and each result is sorted
            ' by IdDisplay.
            violations = (From item In violations
                          Where item.ViolationTypeId = SelectedViolationType.ID
                          Select item
                          Order By item.IdDisplay).ToList()
        End If
        'Filter by ViolationCategory
        If Not String.IsNullOrEmpty(ViolationCategory) Then
            violations = (From item In violations
                          Where item.ViolationCategory = ViolationCategory
                          Select item
                          Order By item.IdDisplay).ToList()
        End If

        ' A new collection is assigned each run, raising ViolationList, and the items are then
        ' added into that bound instance.
        ViolationList = New ThreadSafeObservableCollection(Of Violation)()
        For Each item In violations

            ViolationList.Add(item)
        Next
        IsPageLoading = False
    End Sub

    Private Sub PopulateViolationTypeList()
        ' Types come from configuration. DisplayOrder is copied, but the list keeps configuration
        ' order after the leading ALL entry.
        Dim oList As IList(Of Tormevo.Model.Lookup.ViolationType) = Tormevo.Model.Configuration.Current.ViolationTypes
        ViolationTypeList = New ObservableCollection(Of ViolationType)()
        ' This synthetic entry with ID 0 means "no type filter" to OnThreadedFilterViolations and
        ' is selected by default.
        Dim all As New ViolationType()
        all.Name = "ALL"
        all.ID = 0
        ViolationTypeList.Add(all)
        SelectedViolationType = all

        For Each item As Tormevo.Model.Lookup.ViolationType In oList
            Dim VT As New ViolationType()
            VT.ID = item.ID
            VT.Name = item.Name
            VT.DisplayOrder = item.DisplayOrder
            If item.ID <> 3 Then
                ViolationTypeList.Add(VT)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The selection list is created lazily on the first tick. The Contains check stops a repeated
    ''' true from adding the same violation twice, and a false for an unlisted violation changes
    ''' nothing. Adding or removing raises no change for SelectedViolations; only replacing the list
    ''' does.
    ''' </summary>
    Public Sub OnViolationCheckedChanged(SenderViolation As Violation, IsViolationChecked As Boolean)
        If SelectedViolations Is Nothing Then SelectedViolations = New List(Of Violation)
        If SelectedViolations.Contains(SenderViolation) Then
            If IsViolationChecked = False Then
                SelectedViolations.Remove(SenderViolation)
            End If
        Else
            If IsViolationChecked = True Then
                SelectedViolations.Add(SenderViolation)

            End If
        End If
    End Sub

    Private Sub OnBeginAssessment(value As Object)

        ' Validate records an error when nothing is selected and returns False. In that case
        ' nothing is saved and there is no navigation.
        If Validate(UIFields.OnBeginAssessment) Then

            If SelectedViolations IsNot Nothing AndAlso SelectedViolations.Count > 0 Then

                ' Each wrapper is unwrapped to its model Violation for saving.
                Dim violations As List(Of Tormevo.Model.Violation) = SelectedViolations.ConvertAll(Of Tormevo.Model.Violation)(Function(x) x.Model)
                Dim vendorViolations As List(Of Tormevo.Model.VendorViolation)
                ' Only the investigation branch sets InvestigationID on the new rows. Both
                ' branches create them unassessed and stamped with the current user and vendor.
                If Me.m_InvestigationID > 0 Then

                    vendorViolations = violations.ConvertAll(Of Tormevo.Model.VendorViolation)(Function(x) New Tormevo.Model.VendorViolation() With {.Violation = x, .VendorID = Me.m_CurrentVendor.ID, .InvestigationID = Me.m_InvestigationID, .IsAssessed = False, .OverrideByUserId = Me.m_CurrentUser.ID})
                Else
                    vendorViolations = violations.ConvertAll(Of Tormevo.Model.VendorViolation)(Function(x) New Tormevo.Model.VendorViolation() With {.Violation = x, .VendorID = Me.m_CurrentVendor.ID, .IsAssessed = False, .OverrideByUserId = Me.m_CurrentUser.ID})
                End If
                ' The rows are saved through the triggering event before navigation, so the next
                ' view starts after the save has been made.
                Me.m_AssessingViolations.ViolationTriggeringEvent.SaveViolations(vendorViolations)

                ' The slot was cleared in the constructor, so the same AssessingViolations object,
                ' including its InvestigationID, is handed back here for
                ' VendorViolationAssessment.
                VendorShell.AssessingViolations = Me.m_AssessingViolations
                Dim oVM As Object = New VendorViolationAssessment(True)

                EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.VendorServicesNavigateEvent)().Publish(New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload() With {.View = "VendorViolationAssessment", .ViewModel = oVM})

            End If
        End If
    End Sub

#Region "Amend Approved Buy"
    Private Sub OnCancel(value As Object)
        'Ask for confirmation before navigating back
        ShowMessageBox("Are you sure you want to cancel and lose your changes?", "Confirmation", MessageBoxButton.YesNo,
                      MessageBoxImage.Information, AddressOf OnCancelConfirm, False)
    End Sub

    Private Sub OnCancelConfirm(e As MessageBoxButtonPressedEventArgs)
        ' Only Yes acts; No leaves the page and its selection unchanged.
        If e.Result = MessageBoxResult.Yes Then
            ' Both branches handle the same three event types. With an investigation,
            ' ComplianceBuy gets True, the monitoring visit is built from the event ID plus an
            ' empty VendorInvestigation, and InventoryAudit also gets the investigation ID. For
            ' any other type ID, no navigation occurs.
            If Me.m_InvestigationID > 0 Then
                Select Case Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventTypeId
                    Case TriggeringEvent.TriggeringEventType.CB
                        Dim BPVM As New ComplianceBuy(New Integer?(Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventId), True)
                        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {
                            .View = "ComplianceBuy",
                            .ViewModel = BPVM
                              })
                    Case TriggeringEvent.TriggeringEventType.MV
                        Dim Invest As New Model.VendorInvestigation()
                        Dim MVVM As New VendorMonitoringVisit(Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventId, Invest)

                        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {
                            .View = "VendorMonitoringVisit",
                            .ViewModel = MVVM
                              })
                    Case TriggeringEvent.TriggeringEventType.IA
                        Dim IAVm As New InventoryAudit(Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventId, Me.m_InvestigationID)
                        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {
                            .View = "InventoryAudit",
                            .ViewModel = IAVm
                              })
                End Select
            Else

                Select Case Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventTypeId
                    Case TriggeringEvent.TriggeringEventType.CB
                        Dim BPVM As New ComplianceBuy(New Integer?(Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventId), False)
                        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {
                            .View = "ComplianceBuy",
                            .ViewModel = BPVM
                              })
                    Case TriggeringEvent.TriggeringEventType.MV
                        ' The triggering event ID is used as the monitoring visit ID, and the
                        ' visit is loaded before its view model is built.
                        Dim BPNum As Integer = Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventId
                        Dim MVm = Tormevo.Model.MonitoringVisit.GetMonitoringVisitByID(BPNum)
                        Dim MVVM As New VendorMonitoringVisit(MVm)
                        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {
                            .View = "VendorMonitoringVisit",
                            .ViewModel = MVVM
                              })
                    Case TriggeringEvent.TriggeringEventType.IA
                        Dim IAVm As New InventoryAudit(Me.m_AssessingViolations.ViolationTriggeringEvent.TriggeringEventId)

                        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload() With {
                            .View = "InventoryAudit",
                            .ViewModel = IAVm
                              })
                End Select
            End If
        End If
    End Sub

#End Region


    Private Sub OnViewDetail(value As Object)
        ' The command parameter must be a Violation; any other type makes DirectCast throw.
        Dim V As Violation = DirectCast(value, Violation)
        ' Assigning the property raises ViolationDefinitionPopup, and the popup is then set
        ' read-only with only its OK button visible.
        Me.ViolationDefinitionPopup = New Tormevo.Clinic.ViewModel.ViolationDefinition(V)
        Me.ViolationDefinitionPopup.IsViolationEditable = False
        Me.ViolationDefinitionPopup.IsViewDetailsOkButtonVisible = True
        ' A handler is attached to each new popup when it is created.
        AddHandler Me.ViolationDefinitionPopup.OkPressed, AddressOf OnOkPressed


    End Sub

    Private Sub OnOkPressed()
    End Sub
    Private Function Validate(PropertyName As UIFields) As Boolean
        ' Earlier errors are cleared first, so the summary reflects only this call. Its visibility
        ' follows whether any error remains.
        ClearAllValidationErrors()

        If PropertyName = UIFields.OnBeginAssessment Then
            If SelectedViolations Is Nothing OrElse SelectedViolations.Count = 0 Then
                AddValidationError(PropertyName.ToString, StringTable.VendorViolation.ValidationErrorMessages.RequiredViolationsForAssessment, MessageType.Erratum)
            End If

        End If

        If ValidationErrors.Count = 0 Then
            Me.IsValidationErrorSummaryVisible = False
            Return True
        Else
            Me.IsValidationErrorSummaryVisible = True
            Return False
        End If

    End Function

#End Region

End Class
