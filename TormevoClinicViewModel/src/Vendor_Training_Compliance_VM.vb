' Lists vendors with their training compliance status and lets the user invite the selected vendor
' to training, open a communication for them, or go back. Creating the screen model starts a
' search right away. ExecuteSearch hands OnThreadedSearch to StartAsynchronousTasks, and that
' routine fills SearchResults with one VendorTrainingComplianceVM per result and then clears
' IsPageLoading. The invite and notify commands act on SelectedSearchResult and return without
' doing anything when no row is selected. VendorTrainingComplianceVM copies each search result and
' supplies display text and sort keys for the nullable day counts.
Imports System.Windows.Input
Imports Tormevo.Common
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Services
Imports Tormevo.Services.Events
Imports Tormevo.Clinic.ViewModel.Events

Public Class VendorTrainingCompliance
  Inherits ViewModelBase
  Implements IOverrideShowVendorHeader

  Private m_SearchResults As List(Of VendorTrainingComplianceVM)
  Public Property SearchResults As List(Of VendorTrainingComplianceVM)
    Get
      Return m_SearchResults
    End Get
    Set(ByVal value As List(Of VendorTrainingComplianceVM))
      m_SearchResults = value
      RaisePropertyChanged("SearchResults")
    End Set
  End Property

  Private m_SelectedSearchResult As VendorTrainingComplianceVM
  Public Property SelectedSearchResult As VendorTrainingComplianceVM
    Get
      Return m_SelectedSearchResult
    End Get
    Set(ByVal value As VendorTrainingComplianceVM)
      m_SelectedSearchResult = value
      RaisePropertyChanged("SelectedSearchResult")
    End Set
  End Property

  Private m_InviteTrainingPopup As InviteTrainingPopupVM
  Public Property InviteTrainingPopup As InviteTrainingPopupVM
    Get
      Return m_InviteTrainingPopup
    End Get
    Set(Value As InviteTrainingPopupVM)
      m_InviteTrainingPopup = Value
      RaisePropertyChanged("InviteTrainingPopup")
    End Set
  End Property

  Private m_DoNotShowVendorHeader As Boolean
    Public Property DoNotShowVendorHeader As Boolean Implements IOverrideShowVendorHeader.DoNotShowVendorHeader
        Get
            Return m_DoNotShowVendorHeader
        End Get
        Set(value As Boolean)
            m_DoNotShowVendorHeader = value
            RaisePropertyChanged("DoNotShowVendorHeader")
        End Set
    End Property

#Region "Commands"
  ''' <summary>
  ''' Each read builds a new RelayCommand, and its second delegate gates the command on the named
  ''' security category.
  ''' </summary>
  Public ReadOnly Property SearchCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnSearch, Function() SecurityManager.HasAccess(SecurityCategories.VendorTrainingAttendance_Search))
    End Get
  End Property

  Public ReadOnly Property InviteVendorCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnInviteToTraining, Function() SecurityManager.HasAccess(SecurityCategories.VendorTrainingAttendance_InviteButton))
    End Get
  End Property

  Public ReadOnly Property NotifyVendorCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnNotifyVendorCommand, Function() SecurityManager.HasAccess(SecurityCategories.VendorTrainingAttendance_CommuncationButton))
    End Get
  End Property

  ''' <summary>
  ''' No access check is passed here, unlike the other commands.
  ''' </summary>
  Public ReadOnly Property BPCancelCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New()
    ' The invite popup later reuses this same MessageBoxVM.
    Dim MsgbBoxVM As New MessageBoxVM
    MessageBoxVM = MsgbBoxVM
    HelpLink = Help.Vendor_Training_Compliance
    ' The search starts from the constructor, so results begin loading as soon as the screen model
    ' is created.
    ExecuteSearch()
  End Sub

#End Region

#Region "Search Logic"
  Private Sub OnSearch(value As Object)
    ExecuteSearch()
  End Sub

  Private Sub ExecuteSearch()
    ' When validation fails, no search is started and only the error summary is shown.
    If IsValid Then
      If Not IsPageLoading Then
        IsPageLoading = True
      End If

      StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Nothing)})

    Else
      IsValidationErrorSummaryVisible = True
    End If
  End Sub

  Private Sub OnThreadedSearch(value As Object)
    ' Nothing means no local agency filter is passed; the list is filled only when the user lacks
    ' the Vendor_Popup_Not_LocalAgency_Restricted permission.
    Dim LocalAgencyIDListLocal As List(Of Integer) = Nothing
    If Not SecurityManager.HasAccess(SecurityCategories.Vendor_Popup_Not_LocalAgency_Restricted, True) Then
      LocalAgencyIDListLocal = AppUser.LoggedInUser.GetVendorAvailableLocalAgencyIDs(False)
    End If
    Dim Data = VendorTrainingComplianceSearchResult.VendorTrainingComplianceSearch(LocalAgencyIDListLocal)
    Dim VMResult = New List(Of VendorTrainingComplianceVM)

    ' A Nothing result still produces an empty list, so SearchResults is never set to Nothing by a
    ' search.
    If Data IsNot Nothing Then
      Data.ForEach(Sub(m)
                     VMResult.Add(New VendorTrainingComplianceVM(m))
                   End Sub)
    End If
    ' The whole list is replaced, because the setter's change notification is the only signal
    ' bindings get.
    SearchResults = VMResult

    ' IsPageLoading is cleared only after the new results are assigned.
    IsPageLoading = False
  End Sub

  Private Sub OnInviteToTraining(Param As Object)
    ' This needs a selected row, so nothing happens when none is selected.
    If SelectedSearchResult Is Nothing Then Return
    ' A fresh popup replaces any earlier one on each invite, and it shares the parent's message
    ' box.
    InviteTrainingPopup = New InviteTrainingPopupVM(SelectedSearchResult.VendorID)
    InviteTrainingPopup.MessageBoxVM = MessageBoxVM
    InviteTrainingPopup.ShowPopup = True
  End Sub

  Private Sub OnNotifyVendorCommand(Param As Object)
    If SelectedSearchResult Is Nothing Then Return
    ' Only the vendor and the training invite template are supplied; every other constructor
    ' argument is Nothing.
    Dim CommVM As New VendorCommunication(SelectedSearchResult.VendorID, CommunicationTemplateType.VendorTrainingInvite, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The screen is opened by publishing a navigation event that carries the view name and the
    ' prepared view model.
    EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)().Publish(New NavMgrNavigationPayload() With {
      .View = "VendorCommunication",
      .ViewModel = CommVM
    })
  End Sub

  Private Sub OnCancel(NavigateTo As Object)
    ' A back-navigation event is published with no payload.
    EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
  End Sub

#End Region

End Class

''' <summary>
''' Holds one grid row built from a VendorTrainingComplianceSearchResult.
''' </summary>
Public Class VendorTrainingComplianceVM

  Public Property VendorID As Integer
  Public Property VendorWICId As String
  Public Property Name As String
  Public Property LocalAgencyName As String
  Public Property HasNeverAttended As Boolean
  Public Property AnnualDaysDue As Integer?

  Public Property MandatoryDaysDue As Integer?

#Region "Display Properties"
  ''' <summary>
  ''' HasNeverAttended takes priority over any value. For example, the day count 30 shows "30",
  ''' Nothing shows "N/A", and never attended shows "Never Attended" even when a count exists.
  ''' </summary>
  Public ReadOnly Property AnnualDaysDueDisplay As String
    Get
      If HasNeverAttended Then
        Return "Never Attended"
      ElseIf AnnualDaysDue.HasValue Then
        Return AnnualDaysDue.ToString
      Else
        Return "N/A"
      End If
    End Get
  End Property
  ''' <summary>
  ''' Mirrors the display text so ascending sorts put real day counts first, then N/A (MaxValue -
  ''' 1), then never attended (MaxValue). For example, 5, 30, N/A, Never Attended.
  ''' </summary>
  Public ReadOnly Property AnnualDaysDueSort As Integer
    Get
      If HasNeverAttended Then
        Return Int32.MaxValue
      ElseIf AnnualDaysDue.HasValue Then
        Return AnnualDaysDue.Value
      Else
        Return Int32.MaxValue - 1
      End If
    End Get
  End Property

  Public ReadOnly Property MandatoryDaysDueDisplay As String
    Get
      If MandatoryDaysDue.HasValue Then
        Return MandatoryDaysDue.ToString
      Else
        Return "N/A"
      End If
    End Get
  End Property
  ''' <summary>
  ''' There is no never-attended case here; N/A uses the same MaxValue - 1 key as the annual column.
  ''' </summary>
  Public ReadOnly Property MandatoryDaysDueSort As Integer
    Get
      If MandatoryDaysDue.HasValue Then
        Return MandatoryDaysDue.Value
      Else
        Return Int32.MaxValue - 1
      End If
    End Get
  End Property

#End Region

  Public Sub New(Obj As VendorTrainingComplianceSearchResult)
    VendorID = Obj.VendorID
    VendorWICId = Obj.VendorWICId
    Name = Obj.Name
    HasNeverAttended = Obj.HasNeverAttended
    AnnualDaysDue = Obj.AnnualDaysDue
    MandatoryDaysDue = Obj.MandatoryDaysDue
    ' LocalAgencyName stores the looked-up agency's DisplayName rather than the raw name, and it
    ' stays Nothing when the lookup finds no agency.
    Dim _LocalAgency = LocalAgency.GetLocalAgencyByName(Obj.LocalAgencyName)
    If _LocalAgency IsNot Nothing Then
      Me.LocalAgencyName = _LocalAgency.DisplayName
    End If
  End Sub
End Class
