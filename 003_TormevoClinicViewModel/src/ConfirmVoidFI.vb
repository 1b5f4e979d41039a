Imports System.Collections.ObjectModel

Imports System.Collections.ObjectModel
Imports Tormevo.Model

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

    Private m_FoodInstruments As List(Of FoodInstrument)
    Private m_PrintNew As Boolean
    Private m_SelectedVoidReason As Model.Lookup.FIVoidReason
    Private m_EBTResponses As New List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest))

    ''' <summary>Confirms voiding one food instrument.</summary>
    Public Sub New(ByVal FoodInstrument As FoodInstrument, ByVal PrintNew As Boolean)
        m_FoodInstruments = New List(Of FoodInstrument)
        If FoodInstrument IsNot Nothing Then m_FoodInstruments.Add(FoodInstrument)
        m_PrintNew = PrintNew
    End Sub

    ''' <summary>Confirms voiding the food instruments of these rows.</summary>
    Public Sub New(ByVal FoodInstruments As ObservableCollection(Of FoodInstrumentHelperVM), ByVal PrintNew As Boolean)
        m_FoodInstruments = If(FoodInstruments, New ObservableCollection(Of FoodInstrumentHelperVM)).Select(Function(_Row) _Row.FoodInstrument).Where(Function(_FI) _FI IsNot Nothing).ToList()
        m_PrintNew = PrintNew
    End Sub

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


    ''' <summary>The popup has something to void.</summary>
    Public ReadOnly Property CanShowPopup As Boolean
        Get
            Return m_FoodInstruments.Count > 0
        End Get
    End Property

    ''' <summary>Whether new instruments are printed in place of the voided ones.</summary>
    Public ReadOnly Property PrintNew As Boolean
        Get
            Return m_PrintNew
        End Get
    End Property

    ''' <summary>Run once the popup closes, after a void or a cancel.</summary>
    Public Property PopupClosed As Action

    ''' <summary>The EBT benefit adjustments the void sent, each with its answer.</summary>
    Public ReadOnly Property EBTResponses As List(Of EBTRequestResponsePair(Of EBTAdjustBenefitsRequest))
        Get
            Return m_EBTResponses
        End Get
    End Property

    Public ReadOnly Property FoodInstruments As List(Of FoodInstrument)
        Get
            Return m_FoodInstruments
        End Get
    End Property

    Public ReadOnly Property VoidReasons As IList(Of Model.Lookup.FIVoidReason)
        Get
            Return Model.Lookup.FIVoidReason.GetActiveFIVoidReasons()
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

    Public ReadOnly Property VoidCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnVoid, Function() m_SelectedVoidReason IsNot Nothing AndAlso CanShowPopup)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Voids the instruments for the chosen reason today at the current clinic; on success the
    ''' void is announced, and the popup closes either way.
    ''' </summary>
    Private Sub OnVoid(ByVal e As Object)
        If m_SelectedVoidReason Is Nothing Then Return
        Dim ids As List(Of Integer) = m_FoodInstruments.Select(Function(_FI) _FI.ID).ToList()
        If FoodIssuance.VoidSelectedFoodInstruments(Model.Clinic.Current.ID, ids, m_SelectedVoidReason.ID, TormevoDate.Today) Then
            EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Publish(m_FoodInstruments)
        End If
        ClosePopup()
    End Sub

    Private Sub OnCancel(ByVal e As Object)
        ClosePopup()
    End Sub

    Private Sub ClosePopup()
        ShowPopup = False
        If PopupClosed IsNot Nothing Then PopupClosed.Invoke()
    End Sub

End Class
