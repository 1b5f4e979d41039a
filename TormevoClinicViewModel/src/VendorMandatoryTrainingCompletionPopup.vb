' Lists vendors that still owe mandatory training tied to a training event and lets the user mark
' which ones completed it. The constructor builds one row per outstanding violation and fills in
' each vendor's WicID from the attendee list. OK writes the event ID onto every checked violation
' and closes; Cancel closes without saving.
Imports System.Windows.Input
Imports Tormevo.Model

Public Class VendorMandatoryTrainingCompletionPopup
  Inherits ViewModelBase

  Public Sub New(StaffEventID As Integer, VendorAttendees As List(Of VendorSearchResult))
    m_StaffEventID = StaffEventID
    Dim _Vendors As List(Of MandatoryTrainingVendor) = Model.VendorViolation.GetVendorsWithOutstandingMandatoryTrainingByTrainingEvent(StaffEventID)
    ' VendorWICID comes from the attendee whose ID equals the row's VendorID; a vendor missing
    ' from VendorAttendees gets Nothing there.
    Vendors = New ObjectModel.ObservableCollection(Of VendorMandatoryTrainingVendorItem)(_Vendors.ConvertAll(Function(x) New VendorMandatoryTrainingVendorItem With {.VendorID = x.VendorID, .VendorWICID = (From vendor In VendorAttendees Where vendor.ID = x.VendorID Select vendor.WicID).FirstOrDefault, .VendorName = x.VendorName, .VendorViolationID = x.VendorViolationID, .ViolationDescription = x.ViolationDescription, .ViolationIdentifier = x.ViolationIdentifier}))
  End Sub

#Region " Fields and Properties "

  ''' <summary>
  ''' Event ID kept from construction and written onto violations when OK is pressed.
  ''' </summary>
  Dim m_StaffEventID As Integer

  Dim m_ShowPopup As Boolean
  Public Property ShowPopup() As Boolean
    Get
      Return Me.m_ShowPopup
    End Get
    Set(ByVal value As Boolean)
      Me.m_ShowPopup = value
      Me.RaisePropertyChanged("ShowPopup")
    End Set
  End Property

  Dim m_Vendors As ObjectModel.ObservableCollection(Of VendorMandatoryTrainingVendorItem)
  Public Property Vendors() As ObjectModel.ObservableCollection(Of VendorMandatoryTrainingVendorItem)
    Get
      Return Me.m_Vendors
    End Get

    Set(ByVal value As ObjectModel.ObservableCollection(Of VendorMandatoryTrainingVendorItem))
      Me.m_Vendors = value
      Me.RaisePropertyChanged("Vendors")
    End Set
  End Property

#End Region

#Region " Public Commands "

  Public ReadOnly Property OKCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnOK)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnCancel)
    End Get
  End Property

#End Region

#Region " Private Helper Methods "

  Public Sub OnOK(ByVal Param As Object)
    For Each _Item As VendorMandatoryTrainingVendorItem In Vendors
      ' Unchecked rows are left untouched; each checked row reloads its violation by ID, links it
      ' to this event and saves it individually.
      If _Item.IsCompleted Then
        Dim _VendorViolation As Model.VendorViolation = Model.VendorViolation.GetVendorViolation(_Item.VendorViolationID)
        _VendorViolation.StaffEventID = m_StaffEventID
        _VendorViolation.Save()
      End If
    Next
    ShowPopup = False
  End Sub

  Public Sub OnCancel(ByVal Param As Object)
    ShowPopup = False
  End Sub

#End Region

End Class

Public Class VendorMandatoryTrainingVendorItem

  Public Property VendorID As Integer
  Public Property VendorWICID As String
  Public Property VendorName As String
  Public Property ViolationIdentifier As String
  Public Property ViolationDescription As String
  Public Property VendorViolationID As Integer
  ''' <summary>
  ''' Set by the user in the view; OnOK saves only rows where this is True.
  ''' </summary>
  Public Property IsCompleted As Boolean

End Class
