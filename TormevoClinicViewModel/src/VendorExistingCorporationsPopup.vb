' Lets the user review existing vendor parent records matched to a given vendor parent ID and
' choose one to approve or select. The constructor wraps each match in a VendorParentItem and
' preselects the first, which also sets the approval flags the view binds to. Each command hides
' the popup and raises an event carrying the selected item's ID, or a cancel event, leaving the
' follow-up to whoever handles those events.
Imports System.Windows.Input
Imports Tormevo.Model

Public Class VendorExistingCorporationsPopup

  Inherits ViewModelBase

#Region " Properties "

  Private m_ShowPopup As Boolean
  Public Property ShowPopup() As Boolean
    Get
      Return Me.m_ShowPopup
    End Get
    Set(ByVal value As Boolean)
      Me.m_ShowPopup = value
      Me.RaisePropertyChanged("ShowPopup")
    End Set
  End Property

  Private m_VendorParentMatches As List(Of VendorParentItem)
  Public Property VendorParentMatches As List(Of VendorParentItem)
    Get
      Return Me.m_VendorParentMatches
    End Get
    Set(value As List(Of VendorParentItem))
      Me.m_VendorParentMatches = value
      Me.RaisePropertyChanged("VendorParentMatches")
    End Set
  End Property

  Private m_SelectedVendorParentItem As VendorParentItem
  Public Property SelectedVendorParentItem As VendorParentItem
    Get
      Return Me.m_SelectedVendorParentItem
    End Get
    Set(value As VendorParentItem)
      Me.m_SelectedVendorParentItem = value
      ' Keeps the approval flags in step with the selection on every change.
      Me.SelectedItemIsApproved = Me.m_SelectedVendorParentItem.IsApproved
      Me.RaisePropertyChanged("SelectedVendorParentItem")
    End Set
  End Property

  Private m_SelectedItemIsApproved As Boolean
  Public Property SelectedItemIsApproved() As Boolean
    Get
      Return Me.m_SelectedItemIsApproved
    End Get
    Set(ByVal value As Boolean)
      Me.m_SelectedItemIsApproved = value
      Me.RaisePropertyChanged("SelectedItemIsApproved")
      ' The inverse property has no setter of its own, so its notification is raised here to keep
      ' both bindings in sync.
      Me.RaisePropertyChanged("SelectedItemNotApproved")
    End Set
  End Property

  Public ReadOnly Property SelectedItemNotApproved() As Boolean
    Get
      Return Not Me.m_SelectedItemIsApproved
    End Get
  End Property

#End Region

#Region " Events "

  ''' <summary>
  ''' Listeners receive the ID of the item that was selected when the button was pressed.
  ''' </summary>
  Public Event ApproveButtonPressed(VendorParentID As Integer)
  Public Event SelectButtonPressed(VendorParentID As Integer)
  Public Event CancelButtonPressed()

#End Region

#Region "Constructors"

  Public Sub New(ByRef VendorParentID As Integer)
    VendorParentMatches = New List(Of VendorParentItem)
    ' Matches are loaded once for the given ID; with none, the list stays empty and nothing is
    ' preselected.
    Dim ExistingParentMatches As List(Of Model.VendorParent) = Model.VendorParent.GetVendorParentExistingMatches(VendorParentID).ToList()
    If ExistingParentMatches.Any() Then
      For Each _Item In ExistingParentMatches
        Dim _Parent As Model.VendorParent = _Item 'keeps compiler from complaining that you can't use VendorParent as Byref in a foreach loop
        VendorParentMatches.Add(New VendorParentItem(_Parent))
      Next
    End If
    If VendorParentMatches.Any Then
      ' Assigning through the property runs its setter, so the approval flags reflect the first
      ' match from the start.
      SelectedVendorParentItem = VendorParentMatches.First
    End If
  End Sub

#End Region

#Region "Commands"

  Public ReadOnly Property ApproveCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnApprove)
    End Get
  End Property

  Public ReadOnly Property SelectCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnSelect)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnCancelPopup)
    End Get
  End Property

  Private Sub OnApprove(ByVal NavigateTo As Object)
    ' ShowPopup is cleared before the event is raised, so a handler already sees the popup as
    ' hidden.
    ShowPopup = False
    RaiseEvent ApproveButtonPressed(SelectedVendorParentItem.ID)
  End Sub

  Private Sub OnSelect(ByVal NavigateTo As Object)
    ShowPopup = False
    RaiseEvent SelectButtonPressed(SelectedVendorParentItem.ID)
  End Sub

  Private Sub OnCancelPopup(ByVal NavigateTo As Object)
    ShowPopup = False
    RaiseEvent CancelButtonPressed()
  End Sub

#End Region


End Class

''' <summary>
''' Flat copy of a VendorParent that adds single-string address properties for display.
''' </summary>
Public Class VendorParentItem
  Inherits Model.VendorParent

  ''' <summary>
  ''' Copies fields one by one from the source; any field not listed here keeps its default in the
  ''' copy.
  ''' </summary>
  Public Sub New(ByRef vp As Model.VendorParent)
    Me.ID = vp.ID
    Me.Name = vp.Name
    Me.OfficePhone = vp.OfficePhone
    Me.FederalTaxId = vp.FederalTaxId
    Me.PhysicalAddress = vp.PhysicalAddress
    Me.MailingAddress = vp.MailingAddress
    Me.OfficeEmailAddress = vp.OfficeEmailAddress
    Me.IsApproved = vp.IsApproved
  End Sub

  Public ReadOnly Property FullPhysicalAddress As String
    Get
      ' Formats the physical address into one string through GetFullAddress on the copied address
      ' object.
      Return Me.PhysicalAddress.GetFullAddress
    End Get
  End Property

  Public ReadOnly Property FullMailingAddress As String
    Get
      Return Me.MailingAddress.GetFullAddress
    End Get
  End Property

End Class
