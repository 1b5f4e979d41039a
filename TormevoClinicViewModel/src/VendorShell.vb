''' <summary>
''' The vendor shell: the vendor open in Vendor Management (kept from CurrentVendorChangedEvent),
''' the state the vendor screens hand on to each other, and their redirects, which go through
''' VendorNavigationManager as VendorServicesNavigateEvent.
''' </summary>
Public NotInheritable Class VendorShell

    Private Sub New()
    End Sub

    Shared Sub New()
        EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent)().Subscribe(AddressOf OnCurrentVendorChanged, True)
    End Sub

    ''' <summary>The left panel of the vendor's folder is built again for the vendor opened (or reloaded).</summary>
    Private Shared Sub OnCurrentVendorChanged(Vendor As Model.Vendor)
        CurrentVendor = Vendor
        VendorNavigationManager.Current.ReloadNavPanel = True
    End Sub

    Public Shared Property CurrentVendor As Model.Vendor

    ''' <summary>
    ''' The vendor folder's left panel: it takes the items VendorNavigationManager builds for the open vendor
    ''' (VendorAuthorizationUpdateLeftNavPanelEvent, which it holds by a weak reference, so it is kept here).
    ''' </summary>
    Public Shared ReadOnly Property AuthorizationNavigationBar As New VendorAuthorizationNavigationBarGroupVM

    ''' <summary>Set by a screen whose outcome the vendor is to be told of; the navigation bar then offers the communication.</summary>
    Public Shared Property NotifyVendor As Boolean

    ''' <summary>The violations being assessed, handed to VendorViolationChoices.</summary>
    Public Shared Property AssessingViolations As AssessingViolations

    Public Shared Property WorkingWICTask As Model.WICTask

    Public Shared ReadOnly Property HasPeerGroupAssignment As Boolean
        Get
            Return CurrentVendor IsNot Nothing AndAlso Model.Vendor.GetCurrentPeerGroupAssignment(CurrentVendor.ID) IsNot Nothing
        End Get
    End Property

    Public Shared ReadOnly Property CanNavigateToVendorCommunication As Boolean
        Get
            Return CurrentVendor IsNot Nothing
        End Get
    End Property

    Public Shared Sub ShowNoPeerGroupAssignmentMessage()
        EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent)().Publish(New Events.StatusMessageEventArgs(StringTable.PriceSurvey.InformationalMessages.NoPeerGroupsSetup, Events.StatusMessageTypeEnum.Informational))
    End Sub

    Private Shared Sub Navigate(View As String, Optional ViewModel As Object = Nothing)
        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = View, .ViewModel = ViewModel})
    End Sub

    ''' <summary>Opens the folder of the vendor of that ID, or of the current vendor when none is given, read again.</summary>
    Public Shared Sub RedirectToFolder(Optional VendorID As Integer? = Nothing)
        If Not VendorID.HasValue AndAlso CurrentVendor IsNot Nothing Then VendorID = CurrentVendor.ID
        If VendorID.HasValue Then
            EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent)().Publish(Model.Vendor.GetVendor(VendorID.Value))
        End If
        Navigate("VendorFolder")
    End Sub

    ''' <summary>Reloads the current vendor, so the header and folder show what was just saved.</summary>
    Public Shared Sub RefreshVendor()
        If CurrentVendor Is Nothing Then Return
        EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent)().Publish(Model.Vendor.GetVendor(CurrentVendor.ID))
    End Sub

    ''' <summary>Sets the current vendor's high-risk flag from its high risk records in force and reloads it.</summary>
    Public Shared Sub ResetHighRisk()
        If CurrentVendor Is Nothing Then Return
        CurrentVendor.ResetHighRisk()
        RefreshVendor()
    End Sub

    Public Shared Sub NavigateBack(Parameter As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Parameter)
    End Sub

    ''' <summary>Opens the vendor investigation screen on the investigation of that ID (on none when no ID is given).</summary>
    Public Shared Sub RedirectToInvestigation(InvestigationID As Integer?)
        Navigate("VendorInvestigation", New VendorInvestigation(If(InvestigationID.HasValue, Model.Investigation.GetInvestigation(InvestigationID.Value), Nothing)))
    End Sub

    ''' <summary>Starts assessing violations for the investigation, triggered by Base.</summary>
    Public Shared Sub RedirectToViolationAssessment(InvestigationID As Integer?, Base As Model.IViolationTriggeringEvent)
        AssessingViolations = New AssessingViolations With {.ViolationTriggeringEvent = Base}
        Navigate("VendorViolationChoices", New VendorViolationChoices(False))
    End Sub

    Public Shared Sub RedirectToVendorTrainingEventDetails(Meeting As Object)
        Navigate("VendorTrainingEventDetails", New VendorTrainingEventDetails(CType(Meeting, Meeting)))
    End Sub

    ''' <summary>Opens the food basket analysis; TormevoClinicViewModel has no view model for it, so the shell shows that its view is not written yet.</summary>
    Public Shared Sub RedirectToFoodBasketAnalysis(FoodBasketAnalysisID As Integer?)
        Navigate("FoodBasketAnalysis")
    End Sub

    ''' <summary>Opens the food basket analyses; False when the current vendor has no peer group assignment to analyse.</summary>
    Public Shared Function RedirectToFoodBasketAnalyses() As Boolean
        If Not HasPeerGroupAssignment Then
            ShowNoPeerGroupAssignmentMessage()
            Return False
        End If
        Navigate("FoodBasketAnalyses", New FoodBasketAnalyses())
        Return True
    End Function

End Class
