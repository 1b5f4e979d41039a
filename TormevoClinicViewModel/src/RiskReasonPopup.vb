' Drives a popup that asks the user to pick one of the configured non-analysis open-investigation
' reasons before confirming. Choosing a reason enables saving, and clearing it disables saving
' again. Either button hides the popup and then raises its event. The OK event carries no data, so
' listeners must read RiskReason themselves.
Imports System.Windows.Input

Public Class RiskReasonPopup
    Inherits ViewModelBase

#Region "Private Member Variables"

    Private m_ShowPopup As Boolean
    Private m_RiskReasons As List(Of Tormevo.Clinic.ViewModel.Lookup.NonAnalysisOpenInvestigationReason)
    Private m_RiskReason As ViewModel.Lookup.NonAnalysisOpenInvestigationReason
    Private m_SaveEnabled As Boolean = False
#End Region

#Region "Public Events"
    Public Event OKButtonPressed()
    Public Event CancelButtonPressed()
#End Region

#Region "Properites"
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
    ''' The setter raises no change notification, so replacing the list after binding is not shown
    ''' until the view rebinds.
    ''' </summary>
    Public Property RiskReasons() As List(Of Tormevo.Clinic.ViewModel.Lookup.NonAnalysisOpenInvestigationReason)
        Get
            Return m_RiskReasons
        End Get
        Set(ByVal value As List(Of Tormevo.Clinic.ViewModel.Lookup.NonAnalysisOpenInvestigationReason))
            m_RiskReasons = value
        End Set
    End Property

    Public Property RiskReason() As ViewModel.Lookup.NonAnalysisOpenInvestigationReason
        Get
            Return m_RiskReason
        End Get
        Set(ByVal value As ViewModel.Lookup.NonAnalysisOpenInvestigationReason)
            m_RiskReason = value
            ' Save stays enabled exactly while a reason is selected; SaveEnabled notifies before
            ' RiskReason does.
            If value IsNot Nothing Then
                SaveEnabled = True
            Else
                SaveEnabled = False
            End If
            RaisePropertyChanged("RiskReason")
        End Set
    End Property

    Public Property SaveEnabled() As Boolean
        Get
            Return m_SaveEnabled
        End Get
        Set(ByVal value As Boolean)
            m_SaveEnabled = value
            RaisePropertyChanged("SaveEnabled")
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        ' Copies the configured reasons into a new list, so adding or removing entries here leaves
        ' the configuration collection untouched.
        Me.RiskReasons = ConfigurationVM.NonAnalysisOpenInvestigationReasons.Select(Function(_Item) _Item).ToList
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' Each read builds a new RelayCommand bound to OnSave.
            Return New RelayCommand(AddressOf Me.OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property

#End Region


    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Hides the popup before raising the event, so handlers already see ShowPopup as False;
        ' the command parameter is ignored.
        Me.ShowPopup = False
        RaiseEvent OKButtonPressed()
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        Me.ShowPopup = False
        RaiseEvent CancelButtonPressed()
    End Sub

End Class
