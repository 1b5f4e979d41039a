' Lets the user pick a status for a vendor communication and writes it back to the model only when
' OK is chosen. The constructor seeds the selection from the model's current status, or from the
' None member's string when the status is Nothing. OK copies the selection into the model, calls
' UpdateStatus, hides the popup and then raises OkButtonPressed. Cancel only clears validation
' errors and hides the popup, leaving the model untouched.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class VendorCommunicationStatusUpdate
	Inherits ViewModelBase
	Public Event OkButtonPressed()
	
	Private m_VendorComm As Model.VendorCommunication
	Public Sub New(ByVal VendorComm As Model.VendorCommunication)
		m_VendorComm = VendorComm
		If m_VendorComm.Status IsNot Nothing Then
			SelectedStatus = m_VendorComm.Status
		Else
			SelectedStatus = VendorCommunicationStatus.None.StringValue
		End If
	End Sub
	Public ReadOnly Property StatusList() As List(Of String)
		Get
			Dim outList As List(Of String) = New List(Of String)
			' The list is rebuilt on every read, holding one string per enum member in the order
			' Enum.GetValues returns them.
			For Each item As VendorCommunicationStatus In [Enum].GetValues(GetType(VendorCommunicationStatus))
				outList.Add(item.StringValue)
			Next
			Return outList
		End Get
	End Property
	Private m_SelectedStatus As String
	Public Property SelectedStatus() As String
		Get
			Return m_SelectedStatus
		End Get
		Set(ByVal value As String)
			m_SelectedStatus = value
			RaisePropertyChanged("SelectedStatus")
		End Set
	End Property

	Private m_ShowPopup As Boolean
	Public Property ShowPopup() As Boolean
		Get
			Return m_ShowPopup
		End Get
		Set(ByVal value As Boolean)
			m_ShowPopup = value
			RaisePropertyChanged("ShowPopup")
		End Set
	End Property

	Public ReadOnly Property OkCommand() As ICommand
		Get
			Return New RelayCommand(AddressOf OnOk)
		End Get
	End Property

	Public ReadOnly Property BPCancelCommand() As ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property


	Private Sub OnOk(ByVal value As Object)
		' The status must be assigned before UpdateStatus runs, since UpdateStatus is called with
		' no arguments.
		m_VendorComm.Status = m_SelectedStatus
		m_VendorComm.UpdateStatus()
		ShowPopup = False
		' The event is raised last, so listeners run after the model update and after the popup is
		' already hidden.
		RaiseEvent OkButtonPressed()
	End Sub

	Private Sub OnCancel(ByVal value As Object)
		ClearAllValidationErrors()
		ShowPopup = False
	End Sub

End Class
