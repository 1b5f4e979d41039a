Imports System.Collections.ObjectModel

''' <summary>
''' Popup that confirms voiding the selected food instruments and shows the EBT responses of the
''' void.
''' </summary>
Public Class ConfirmVoidFI
    Inherits ViewModelBase

    ''' <summary>Creation statuses of the food instruments that can still be voided.</summary>
    Private Shared ReadOnly VoidableCreationStatusIDs As Integer() = {1, 2, 3}

    Private m_FoodInstruments As ObservableCollection(Of FoodInstrumentHelperVM)
    Private m_IsReplacement As Boolean
    Private m_SelectedVoidReason As Model.Lookup.FIVoidReason
    Private m_EBTResponses As New List(Of Model.EBTRequestResponsePair(Of Model.EBTAdjustBenefitsRequest))

    ''' <summary>
    ''' Confirms the void of the food instruments; IsReplacement tells that new instruments replace
    ''' the voided ones.
    ''' </summary>
    Public Sub New(ByVal FoodInstruments As ObservableCollection(Of FoodInstrumentHelperVM), ByVal IsReplacement As Boolean)
        m_FoodInstruments = FoodInstruments
        m_IsReplacement = IsReplacement
    End Sub

    ''' <summary>Confirms the void of one food instrument, when it can still be voided.</summary>
    Public Sub New(ByVal FoodInstrument As Model.FoodInstrument, ByVal IsReplacement As Boolean)
        Me.New(New ObservableCollection(Of FoodInstrumentHelperVM)(
               {FoodInstrument}.Where(Function(_FI) VoidableCreationStatusIDs.Contains(_FI.ctFICreationStatusID)).Select(Function(_FI) New FoodInstrumentHelperVM(_FI))), IsReplacement)
    End Sub

    Public ReadOnly Property FoodInstruments As ObservableCollection(Of FoodInstrumentHelperVM)
        Get
            Return m_FoodInstruments
        End Get
    End Property

    Public ReadOnly Property IsReplacement As Boolean
        Get
            Return m_IsReplacement
        End Get
    End Property

    ''' <summary>There is something to void.</summary>
    Public ReadOnly Property CanShowPopup As Boolean
        Get
            Return m_FoodInstruments IsNot Nothing AndAlso m_FoodInstruments.Count > 0
        End Get
    End Property

    ''' <summary>The reasons a food instrument can be voided for.</summary>
    Public ReadOnly Property VoidReasons As IList(Of Model.Lookup.FIVoidReason)
        Get
            Return Model.Configuration.Current.FIVoidReasons
        End Get
    End Property

    Public Property SelectedVoidReason As Model.Lookup.FIVoidReason
        Get
            Return m_SelectedVoidReason
        End Get
        Set(value As Model.Lookup.FIVoidReason)
            m_SelectedVoidReason = value
            RaisePropertyChanged("SelectedVoidReason")
        End Set
    End Property

    ''' <summary>The EBT host's answers to the void.</summary>
    Public ReadOnly Property EBTResponses As List(Of Model.EBTRequestResponsePair(Of Model.EBTAdjustBenefitsRequest))
        Get
            Return m_EBTResponses
        End Get
    End Property

    ''' <summary>Run once the popup has closed, after a void or a cancel.</summary>
    Public Property PopupClosed As Action

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property VoidCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnVoid, Function() CanShowPopup AndAlso m_SelectedVoidReason IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(_Param) ClosePopup())
        End Get
    End Property

    ''' <summary>
    ''' Voids the instruments (the selected ones, or all when none is selected) at the current
    ''' clinic for the chosen reason; on success tells the screens and closes.
    ''' </summary>
    Private Sub OnVoid(ByVal Param As Object)
        Dim _ToVoid = m_FoodInstruments.Where(Function(_FI) _FI.IsSelected).ToList()
        If _ToVoid.Count = 0 Then _ToVoid = m_FoodInstruments.ToList()
        Dim _Voided As Boolean = Model.FoodIssuance.VoidSelectedFoodInstruments(Model.Clinic.Current.ID, _ToVoid.Select(Function(_FI) _FI.FoodInstrument.ID).ToList(), m_SelectedVoidReason.ID, Model.TormevoDateTime.Now)
        If _Voided Then
            EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent)().Publish(_ToVoid.Select(Function(_FI) _FI.FoodInstrument).ToList())
            ClosePopup()
        End If
    End Sub

    Private Sub ClosePopup()
        ShowPopup = False
        If PopupClosed IsNot Nothing Then PopupClosed.Invoke()
    End Sub

End Class
