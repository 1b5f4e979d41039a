' Builds the display model for one peer group card. The constructor turns a criteria setting and
' its criteria into labelled rows. Each active criterion becomes one PeerGroupControlItem, with a
' prioritised name and readable value text. The rows are then copied into a second list sorted by
' priority, the group's assigned-vendor count is fetched once, and its inactive flag is copied.
' Two commands act on the group: edit publishes a navigation event to the DefinePeerGroup view,
' and delete raises one of two events depending on the vendor count, so listeners decide what
' happens next.
Imports Tormevo.Model
Imports System.Windows.Input

Public Class PeerGroupControl
    Inherits Tormevo.Clinic.ViewModel.ViewModelBase

#Region "Events"
    ''' <summary>
    ''' Raised by the delete command only when AssignedVendors is zero. It passes both the group and
    ''' this control, so a listener knows which card the press came from.
    ''' </summary>
    Public Event DeleteButtonPressed(_PeerGroup As Tormevo.Model.PeerGroup, _PeerGroupControl As PeerGroupControl)
    ''' <summary>
    ''' Raised instead of DeleteButtonPressed whenever AssignedVendors is not zero, with the same
    ''' two arguments.
    ''' </summary>
    Public Event CannotDeleteButtonPressed(_PeerGroup As Tormevo.Model.PeerGroup, _PeerGroupControl As PeerGroupControl)
#End Region



#Region "Fields"
    ''' <summary>
    ''' Set only by the parameterised constructor. After the parameterless constructor it stays
    ''' Nothing, and both command handlers then pass Nothing along.
    ''' </summary>
    Private m_PeerGroup As Tormevo.Model.PeerGroup
    Private m_PeerGroupHeader As String

    ''' <summary>
    ''' Rows in the fixed order the constructor checks the criteria, not in priority order.
    ''' </summary>
    Private m_PeerGroupControlItems As New List(Of PeerGroupControlItem)
    ''' <summary>
    ''' The same row objects as PeerGroupControlItems, sorted ascending by CriteriaPriority. It is
    ''' filled once at the end of the constructor, so rows added to the first list later do not
    ''' appear here.
    ''' </summary>
    Private m_PeerGroupControlItems2 As New List(Of PeerGroupControlItem)

    ''' <summary>
    ''' Holds the count as read during construction; nothing in this class refreshes it.
    ''' OnDeletePeerGroup chooses its event from this value alone.
    ''' </summary>
    Private m_AssignedVendors As Integer
    ''' <summary>
    ''' Copied from PeerGroup.Inactive at construction; the setter only stores the value.
    ''' </summary>
    Private m_InactiveVisible As Boolean = False

#End Region

#Region "Properties"


    Public Property PeerGroup() As Tormevo.Model.PeerGroup
        Get
            Return m_PeerGroup
        End Get
        Set(ByVal value As Tormevo.Model.PeerGroup)
            m_PeerGroup = value
        End Set
    End Property

    Public Property PeerGroupHeader() As String
        Get
            Return m_PeerGroupHeader
        End Get
        Set(ByVal value As String)
            m_PeerGroupHeader = value
        End Set
    End Property

    Public Property PeerGroupControlItems() As List(Of PeerGroupControlItem)
        Get
            Return m_PeerGroupControlItems
        End Get
        Set(ByVal value As List(Of PeerGroupControlItem))
            m_PeerGroupControlItems = value
        End Set
    End Property

    Public Property PeerGroupControlItems2() As List(Of PeerGroupControlItem)
        Get
            Return m_PeerGroupControlItems2
        End Get
        Set(ByVal value As List(Of PeerGroupControlItem))
            m_PeerGroupControlItems2 = value
        End Set
    End Property

    Public Property AssignedVendors() As Integer
        Get
            Return m_AssignedVendors
        End Get
        Set(ByVal value As Integer)
            m_AssignedVendors = value
        End Set
    End Property

    Public Property InactiveVisible() As Boolean
        Get
            Return m_InactiveVisible
        End Get
        Set(ByVal value As Boolean)
            m_InactiveVisible = value
        End Set
    End Property

#End Region

#Region "Ctor"

    ''' <summary>
    ''' _Group must not be Nothing, because its Name is read straight away. If _GroupCriteriaSetting
    ''' is Nothing, no rows are built and both lists stay empty. Each criterion whose Active flag is
    ''' set adds exactly one row. When _GroupCriteria is Nothing, every active row gets its "Any
    ''' ..." text.
    ''' </summary>
    Public Sub New(ByVal _Group As Tormevo.Model.PeerGroup, ByVal _GroupCriteriaSetting As Tormevo.Model.PeerGroupCriteriaSetting, ByVal _GroupCriteria As Tormevo.Model.PeerGroupCriteria)

        PeerGroup = _Group
        PeerGroupHeader = _Group.Name

        ''Add the peer group  criatera to the control
        Dim item As PeerGroupControlItem
        ' Full list of configured store types, used both to resolve IDs to names and to tell
        ' "every type" apart from a real selection.
        Dim _storeTypes As IList(Of Lookup.VendorStoreType)
        If (Not _GroupCriteriaSetting Is Nothing) Then
            If (_GroupCriteriaSetting.StoreTypeActive) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.StoreTypePriority
                ' The priority is written into the label, so a priority of 2 gives "(2) Store
                ' Type".
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Store Type"
                If Not _GroupCriteria Is Nothing Then
                    _storeTypes = ConfigurationVM.VendorStoreTypes
                    ' Names are listed only when three things hold: the selection is non-empty, it
                    ' differs in size from the full store-type list, and its first entry has a
                    ' value. For example, with 5 configured types, a criteria list of 2 IDs shows
                    ' two names. A list of all 5 IDs is shown as "Any Type", the same as no
                    ' selection.
                    If (_GroupCriteria.StoreTypes.Count > 0) AndAlso (_storeTypes.Count <> _GroupCriteria.StoreTypes.Count) AndAlso (_GroupCriteria.StoreTypes(0).HasValue = True) Then
                        For Each typeId In _GroupCriteria.StoreTypes
                            ' IDs with no matching configured type are skipped silently. Each
                            ' found name is followed by a newline, so the value ends with a
                            ' trailing line break.
                            Dim storetype = _storeTypes.Where(Function(x) x.ID = typeId.Value).FirstOrDefault
                            If Not storetype Is Nothing Then item.CriteriaValue &= storetype.Name & vbNewLine
                        Next

                    Else
                        item.CriteriaValue = "Any Type"
                    End If
                Else
                    item.CriteriaValue = "Any Type"
                End If
                PeerGroupControlItems.Add(item)
            End If
            If (_GroupCriteriaSetting.GeographicAreaActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.GeographicAreaPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Geographic Area"
                If Not _GroupCriteria Is Nothing Then
                    If Not IsNothing(_GroupCriteria.GeographicAreaID) Then
                        ' Single requires exactly one geographic area with this ID; zero or
                        ' several matches throw.
                        Dim area As Model.GeographicArea = Model.GeographicArea.GetAllGeographicArea.Where(Function(_Item As Model.GeographicArea) _Item.ID = _GroupCriteria.GeographicAreaID).Single
                        item.CriteriaValue = area.Name
                    Else
                        item.CriteriaValue = "Any Area"
                    End If
                Else
                    item.CriteriaValue = "Any Area"
                End If
                PeerGroupControlItems.Add(item)
            End If
            If (_GroupCriteriaSetting.SalesVolumeActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.SalesVolumePriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Sales Volume"
                If Not _GroupCriteria Is Nothing Then
                    ' Range text follows four cases. With neither bound it is "Any Amount". With
                    ' only a maximum it is "0 - max", and with only a minimum it is "min - * ".
                    ' With both it is "min - max". For example, min 10000 and max 50000 give
                    ' "$10,000 - $50,000" under a US culture; FormatCurrency with 0 digits drops
                    ' the cents and uses the current culture's symbol.
                    If IsNothing(_GroupCriteria.SalesVolumeMinRange) And IsNothing(_GroupCriteria.SalesVolumeMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.SalesVolumeMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatCurrency(_GroupCriteria.SalesVolumeMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.SalesVolumeMaxRange) Then
                        item.CriteriaValue = FormatCurrency(_GroupCriteria.SalesVolumeMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatCurrency(_GroupCriteria.SalesVolumeMinRange, 0) & " - " & FormatCurrency(_GroupCriteria.SalesVolumeMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If

                PeerGroupControlItems.Add(item)
            End If
            ' Same four-case range text as Sales Volume, formatted as currency.
            If (_GroupCriteriaSetting.SNAPSalesActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.SNAPSalesPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "SNAP Sales"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.SNAPSalesMinRange) And IsNothing(_GroupCriteria.SNAPSalesMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.SNAPSalesMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatCurrency(_GroupCriteria.SNAPSalesMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.SNAPSalesMaxRange) Then
                        item.CriteriaValue = FormatCurrency(_GroupCriteria.SNAPSalesMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatCurrency(_GroupCriteria.SNAPSalesMinRange, 0) & " - " & FormatCurrency(_GroupCriteria.SNAPSalesMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If
                PeerGroupControlItems.Add(item)
            End If
            ' Same range pattern, but FormatNumber gives grouped digits with no currency symbol,
            ' so 25000 shows as "25,000" under a US culture.
            If (_GroupCriteriaSetting.PopulationCenterActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.PopulationCenterPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Population Center"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.PopulationCenterMinRange) And IsNothing(_GroupCriteria.PopulationCenterMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.PopulationCenterMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatNumber(_GroupCriteria.PopulationCenterMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.PopulationCenterMaxRange) Then
                        item.CriteriaValue = FormatNumber(_GroupCriteria.PopulationCenterMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatNumber(_GroupCriteria.PopulationCenterMinRange, 0) & " - " & FormatNumber(_GroupCriteria.PopulationCenterMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If
                PeerGroupControlItems.Add(item)
            End If
            ' Same currency range pattern as the other sales criteria.
            If (_GroupCriteriaSetting.WICSalesActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.WICSalesPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "WIC Sales"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.WICSalesMinRange) And IsNothing(_GroupCriteria.WICSalesMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.WICSalesMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatCurrency(_GroupCriteria.WICSalesMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.WICSalesMaxRange) Then
                        item.CriteriaValue = FormatCurrency(_GroupCriteria.WICSalesMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatCurrency(_GroupCriteria.WICSalesMinRange, 0) & " - " & FormatCurrency(_GroupCriteria.WICSalesMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If
                PeerGroupControlItems.Add(item)
            End If
            ' Counts are formatted with FormatNumber, so no currency symbol appears.
            If (_GroupCriteriaSetting.UniqueParticipantsServedActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.UniqueParticipantsServedPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Participants Served"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.UniqueParticipantsServedMinRange) And IsNothing(_GroupCriteria.UniqueParticipantsServedMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.UniqueParticipantsServedMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatNumber(_GroupCriteria.UniqueParticipantsServedMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.UniqueParticipantsServedMaxRange) Then
                        item.CriteriaValue = FormatNumber(_GroupCriteria.UniqueParticipantsServedMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatNumber(_GroupCriteria.UniqueParticipantsServedMinRange, 0) & " - " & FormatNumber(_GroupCriteria.UniqueParticipantsServedMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If

                PeerGroupControlItems.Add(item)
            End If
            ' Same number-range pattern as Population Center.
            If (_GroupCriteriaSetting.NumberOfRegistersActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.NumberOfRegistersPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Number of Registers"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.NumberOfRegistersMinRange) And IsNothing(_GroupCriteria.NumberOfRegistersMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.NumberOfRegistersMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatNumber(_GroupCriteria.NumberOfRegistersMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.NumberOfRegistersMaxRange) Then
                        item.CriteriaValue = FormatNumber(_GroupCriteria.NumberOfRegistersMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatNumber(_GroupCriteria.NumberOfRegistersMinRange, 0) & " - " & FormatNumber(_GroupCriteria.NumberOfRegistersMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If
                PeerGroupControlItems.Add(item)
            End If

            ' Same number-range pattern; the row is still labelled even when both bounds are
            ' missing.
            If (_GroupCriteriaSetting.SquareFootageActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.SquareFootagePriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Square Footage"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.SquareFootageMinRange) And IsNothing(_GroupCriteria.SquareFootageMaxRange) Then
                        item.CriteriaValue = "Any Amount"
                    ElseIf IsNothing(_GroupCriteria.SquareFootageMinRange) Then
                        item.CriteriaValue = "0" & " - " & FormatNumber(_GroupCriteria.SquareFootageMaxRange, 0)
                    ElseIf IsNothing(_GroupCriteria.SquareFootageMaxRange) Then
                        item.CriteriaValue = FormatNumber(_GroupCriteria.SquareFootageMinRange, 0) & " - * "
                    Else
                        item.CriteriaValue = FormatNumber(_GroupCriteria.SquareFootageMinRange, 0) & " - " & FormatNumber(_GroupCriteria.SquareFootageMaxRange, 0)
                    End If
                Else
                    item.CriteriaValue = "Any Amount"
                End If
                PeerGroupControlItems.Add(item)
            End If


            ' Yes/no criteria use three states: a missing value shows "Any Value", otherwise CStr
            ' of the Boolean gives "True" or "False".
            If (_GroupCriteriaSetting.HasScannersActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.HasScannerPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Has Scanners"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.HasScanners) Then
                        item.CriteriaValue = "Any Value"
                    Else
                        item.CriteriaValue = CStr(_GroupCriteria.HasScanners.Value)
                    End If
                Else
                    item.CriteriaValue = "Any Value"
                End If
                PeerGroupControlItems.Add(item)
            End If
            If (_GroupCriteriaSetting.HasWICScannersActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.HasWICScannersPriority
                ' Same three-state text as Has Scanners, under the label "WIC Enabled Scanners".
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "WIC Enabled Scanners"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.HasWICScanners) Then
                        item.CriteriaValue = "Any Value"
                    Else
                        item.CriteriaValue = CStr(_GroupCriteria.HasWICScanners.Value)
                    End If
                Else
                    item.CriteriaValue = "Any Value"
                End If
                PeerGroupControlItems.Add(item)
            End If
            ' The Above50Percent criterion is shown under the label "50% WIC Sales", using the
            ' same three-state text.
            If (_GroupCriteriaSetting.Above50PercentActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.Above50PercentPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "50% WIC Sales"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.Above50Percent) Then
                        item.CriteriaValue = "Any Value"
                    Else
                        item.CriteriaValue = CStr(_GroupCriteria.Above50Percent.Value)
                    End If
                Else
                    item.CriteriaValue = "Any Value"
                End If
                PeerGroupControlItems.Add(item)
            End If
            ' The PreviouslyAuthorized criterion is shown under the label "Recently Authorized".
            If (_GroupCriteriaSetting.PreviouslyAuthorizedActive = True) Then
                item = New PeerGroupControlItem
                item.CriteriaPriority = _GroupCriteriaSetting.PreviouslyAuthorizedPriority
                item.CriteriaName = "(" & item.CriteriaPriority & ") " & "Recently Authorized"
                If Not _GroupCriteria Is Nothing Then
                    If IsNothing(_GroupCriteria.PreviouslyAuthorized) Then
                        item.CriteriaValue = "Any Value"
                    Else : item.CriteriaValue = CStr(_GroupCriteria.PreviouslyAuthorized.Value)
                    End If
                Else
                    item.CriteriaValue = "Any Value"
                End If
                PeerGroupControlItems.Add(item)
            End If
        End If

        ' OrderBy is a stable sort, so rows with equal priorities keep their construction order.
        ' The loop variable is a local that only shares its name with the item type.
        For Each PeerGroupControlItem In PeerGroupControlItems.OrderBy(Function(_ControlItem As PeerGroupControlItem) _ControlItem.CriteriaPriority)
            PeerGroupControlItems2.Add(PeerGroupControlItem)
        Next

        ' Read once here. It decides later whether the delete command raises DeleteButtonPressed
        ' or CannotDeleteButtonPressed.
        AssignedVendors = PeerGroup.GetVendorCountByPeerGroup(PeerGroup.ID)

        ' The control exposes the group's inactive state as visibility, so an inactive group makes
        ' InactiveVisible True.
        InactiveVisible = PeerGroup.Inactive


    End Sub

    ''' <summary>
    ''' Leaves PeerGroup and PeerGroupHeader as Nothing, both lists empty, and AssignedVendors at
    ''' zero. The commands still work, but they act on a Nothing group.
    ''' </summary>
    Public Sub New()


    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' A new RelayCommand is built on every read. Its CanExecute is True only when SecurityManager
    ''' does not report the peer-group section as read-only.
    ''' </summary>
    Public ReadOnly Property EditPeerGroup() As ICommand
        Get

            Return New RelayCommand(Sub(param) OnEditPeerGroup(param), Function() SecurityManager.IsReadOnly(SecurityManager.ENUM_SECT.VN_VM_PEER_GROUP, False) = False)
        End Get
    End Property

    ''' <summary>
    ''' Guarded by the same read-only check as EditPeerGroup. Enabling it does not delete anything;
    ''' it only leads to one of the two events being raised.
    ''' </summary>
    Public ReadOnly Property DeletePeerGroup() As ICommand
        Get
            Return New RelayCommand(Sub(param) OnDeletePeerGroup(param), Function() SecurityManager.IsReadOnly(SecurityManager.ENUM_SECT.VN_VM_PEER_GROUP, False) = False)
        End Get
    End Property

#End Region

#Region "Command Handlers"

    ''' <summary>
    ''' The command parameter is ignored. Navigation goes to the "DefinePeerGroup" view with a new
    ''' DefinePeerGroup view model built around this control's PeerGroup object.
    ''' </summary>
    Private Sub OnEditPeerGroup(ByVal NavigateTo As Object)

        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish(
        New Tormevo.Clinic.ViewModel.Events.NavMgrNavigationPayload With {
                .View = "DefinePeerGroup",
                .ViewModel = New DefinePeerGroup(PeerGroup)
            }
        )

    End Sub

    ''' <summary>
    ''' The choice rests only on the vendor count captured at construction. Zero raises
    ''' DeleteButtonPressed, and any other count raises CannotDeleteButtonPressed; the parameter is
    ''' unused.
    ''' </summary>
    Private Sub OnDeletePeerGroup(ByVal NavigateTo As Object)
        If AssignedVendors = 0 Then
            RaiseEvent DeleteButtonPressed(PeerGroup, Me)
        Else : RaiseEvent CannotDeleteButtonPressed(PeerGroup, Me)
        End If

    End Sub

#End Region

End Class
