' Backs a popup that shows one VendorViolation and reports the user's choice to its owner through
' events. OK raises OkButtonPressed and then hides the popup. Cancel first clears validation
' errors and hides the popup, then raises CancelButtonPressed, so Cancel handlers see the popup
' already closed.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.ProxyService
Imports Tormevo.Model

Public Class VendorViolationDetail
    Inherits ViewModelBase

    Public Event CancelButtonPressed()
    Public Event OkButtonPressed()

    Public Sub New(VendorViolation As VendorViolation)
        Me.VendorViolation = VendorViolation
        ' Each instance gets its own MessageBoxVM.
        Me.MessageBoxVM = New MessageBoxVM
    End Sub

    Public ReadOnly Property OkCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf OnOk)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Dim _CreateCommand As New Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(_CreateCommand)
        End Get
    End Property

    Private m_VendorViolation As VendorViolation
    Public Property VendorViolation() As VendorViolation
        Get
            Return m_VendorViolation
        End Get
        Set(value As VendorViolation)
            m_VendorViolation = value
            RaisePropertyChanged("VendorViolation")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private Sub OnOk(value As Object)
        ' OkButtonPressed handlers run while ShowPopup is still True.
        RaiseEvent OkButtonPressed()
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Close the modal
    ''' </summary>
    Private Sub OnCancel(value As Object)
        ClearAllValidationErrors()
        ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub

End Class
