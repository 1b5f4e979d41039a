''' <summary>
''' Screen of one investigation of a vendor (its compliance buys, monitoring visits, inventory
''' audits and the violations they found).
''' </summary>
Public Class VendorInvestigation
    Inherits ViewModelBase

    ''' <summary>
    ''' The page opened by name (the vendor menu's Open Investigation): the current vendor's open investigation, or a
    ''' new one of that vendor when none is open.
    ''' </summary>
    Public Sub New()
        Me.New(If(VendorShell.CurrentVendor Is Nothing, Nothing,
                  If(Model.Investigation.GetExistingOpenInvestigation(VendorShell.CurrentVendor.ID),
                     New Model.Investigation With {.VendorID = VendorShell.CurrentVendor.ID})))
    End Sub

    ''' <summary>Shows that investigation.</summary>
    Public Sub New(ByVal Investigation As Model.Investigation)
        Me.Investigation = Investigation
    End Sub

    ''' <summary>The investigation shown.</summary>
    Public Property Investigation As Model.Investigation

    ''' <summary>The popup that closes the investigation (its date, assessment and comment).</summary>
    Public Property InvestigationClose As InvestigationClosePopup

    ''' <summary>The popup choosing the action (inventory audit or compliance buy) taken in the investigation.</summary>
    Public Property ActionSelect As InvestigationActionSelect

    ''' <summary>Closes the investigation shown, when it is stored and not closed yet.</summary>
    Public ReadOnly Property CloseInvestigationCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseInvestigation, Function(x) InvestigationID > 0 AndAlso Investigation.ClosedDate = Date.MinValue)
        End Get
    End Property

    ''' <summary>Adds an action to the investigation shown: the popup's choice opens a new inventory audit or compliance buy of it.</summary>
    Public ReadOnly Property AddActionCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddAction, Function(x) InvestigationID > 0 AndAlso VendorShell.CurrentVendor IsNot Nothing)
        End Get
    End Property

    Private Sub OnCloseInvestigation(ByVal Param As Object)
        InvestigationClose = New InvestigationClosePopup(Investigation)
        AddHandler InvestigationClose.CloseButtonPressed, Sub() RaisePropertyChanged("Investigation")
        InvestigationClose.ShowPopup = True
        RaisePropertyChanged("InvestigationClose")
    End Sub

    Private Sub OnAddAction(ByVal Param As Object)
        ActionSelect = New InvestigationActionSelect(New Model.VendorInvestigation With {.ID = InvestigationID})
        AddHandler ActionSelect.SaveButtonPressed, AddressOf OnActionSelected
        ActionSelect.ShowPopup = True
        RaisePropertyChanged("ActionSelect")
    End Sub

    ''' <summary>Opens a new action of the chosen type in this investigation, as the violation choices reopen them.</summary>
    Private Sub OnActionSelected()
        Dim _Payload As New Events.NavMgrNavigationPayload
        Select Case CType([Enum].Parse(GetType(InvestigationActionType), ActionSelect.SelectedActionType), InvestigationActionType)
            Case InvestigationActionType.InventoryAudit
                _Payload.View = "InventoryAudit"
                _Payload.ViewModel = New InventoryAudit(0, InvestigationID)
            Case InvestigationActionType.ComplianceBuy
                _Payload.View = "ComplianceBuy"
                _Payload.ViewModel = New ComplianceBuy(Nothing, True)
        End Select
        EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)().Publish(_Payload)
    End Sub

    ''' <summary>ID of the investigation shown; 0 when there is none.</summary>
    Public ReadOnly Property InvestigationID As Integer
        Get
            Return If(Investigation Is Nothing, 0, Investigation.ID)
        End Get
    End Property

End Class
