Imports System.Collections.ObjectModel
Imports Tormevo.Model

''' <summary>
''' Popup that confirms voiding the selected food instruments and shows the EBT responses of the
''' void.
''' </summary>
Public Class ConfirmVoidFI
    Inherits ViewModelBase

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
