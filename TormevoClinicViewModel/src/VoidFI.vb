''' <summary>
''' Screen that voids issued food instruments: the current family's instruments not voided yet, of which
''' the ones checked are voided through the confirmation popup (ConfirmVoidFI); the list then reloads.
''' </summary>
Public Class VoidFI
    Inherits ViewModelBase

    Private ReadOnly m_Family As Model.Family
    Private m_FoodInstruments As New ObservableCollection(Of FoodInstrumentHelperVM)
    Private m_SelectedFoodInstrument As FoodInstrumentHelperVM
    Private m_ConfirmVoidVM As ConfirmVoidFI

    ''' <summary>The instruments of the family open in participant services (the shell creates the page so).</summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
    End Sub

    Public Sub New(ByVal Family As Model.Family)
        m_Family = Family
        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM
        LoadFoodInstruments()
    End Sub

    ''' <summary>The family whose instruments are shown; Nothing when no family is open.</summary>
    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

    ''' <summary>The family's food instruments not voided yet; those checked (IsSelected) are voided.</summary>
    Public Property FoodInstruments As ObservableCollection(Of FoodInstrumentHelperVM)
        Get
            Return m_FoodInstruments
        End Get
        Set(value As ObservableCollection(Of FoodInstrumentHelperVM))
            m_FoodInstruments = value
            RaisePropertyChanged("FoodInstruments")
        End Set
    End Property

    Public Property SelectedFoodInstrument As FoodInstrumentHelperVM
        Get
            Return m_SelectedFoodInstrument
        End Get
        Set(value As FoodInstrumentHelperVM)
            m_SelectedFoodInstrument = value
            RaisePropertyChanged("SelectedFoodInstrument")
        End Set
    End Property

    ''' <summary>The confirmation popup of the void (reason chosen there).</summary>
    Public Property ConfirmVoidVM As ConfirmVoidFI
        Get
            Return m_ConfirmVoidVM
        End Get
        Set(value As ConfirmVoidFI)
            m_ConfirmVoidVM = value
            RaisePropertyChanged("ConfirmVoidVM")
        End Set
    End Property

    ''' <summary>Asks to void the instruments checked, or the one selected when none is checked.</summary>
    Public ReadOnly Property VoidCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnVoid, Function() Not PageIsReadOnly AndAlso (m_SelectedFoodInstrument IsNot Nothing OrElse m_FoodInstruments.Any(Function(_FI) _FI.IsSelected)))
        End Get
    End Property

    ''' <summary>Opens the details of the selected instrument; going back from them returns here.</summary>
    Public ReadOnly Property ViewDetailsCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewDetails, Function() m_SelectedFoodInstrument IsNot Nothing)
        End Get
    End Property

    Private Sub LoadFoodInstruments()
        If m_Family Is Nothing Then
            FoodInstruments = New ObservableCollection(Of FoodInstrumentHelperVM)
            Return
        End If
        FoodInstruments = New ObservableCollection(Of FoodInstrumentHelperVM)(
            Model.FoodIssuance.GetFoodInstrumentsByFamily(m_Family.ID, False).Select(Function(_FI) New FoodInstrumentHelperVM(_FI)))
    End Sub

    Private Sub OnVoid(ByVal e As Object)
        Dim toVoid = m_FoodInstruments.Where(Function(_FI) _FI.IsSelected).ToList()
        If toVoid.Count = 0 AndAlso m_SelectedFoodInstrument IsNot Nothing Then toVoid.Add(m_SelectedFoodInstrument)
        If toVoid.Count = 0 Then Return
        Dim confirm As New ConfirmVoidFI(New ObservableCollection(Of FoodInstrumentHelperVM)(toVoid), False) With {.MessageBoxVM = Me.MessageBoxVM}
        confirm.PopupClosed = Sub() LoadFoodInstruments()
        EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Subscribe(AddressOf OnVoidSuccessful, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
        ConfirmVoidVM = confirm
        confirm.ShowPopup = True
    End Sub

    Private Sub OnVoidSuccessful(ByVal Voided As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Unsubscribe(AddressOf OnVoidSuccessful)
        PostStatusMessage(String.Format("{0} food instrument(s) voided.", CType(Voided, List(Of Model.FoodInstrument)).Count))
    End Sub

    Private Sub OnViewDetails(ByVal e As Object)
        Dim details As New FIDetailsForInvestigateSearchScreen(m_SelectedFoodInstrument.FoodInstrument, True) With {.VoidFIParentVM = Me}
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "FIDetailsForInvestigateSearchScreen", .ViewModel = details})
    End Sub

    Public Overrides Sub Unload()
        EventAggregatorservice.EventService.GetEvent(Of Events.ConfirmVoidFIVoidFISuccessfulEvent).Unsubscribe(AddressOf OnVoidSuccessful)
        MyBase.Unload()
    End Sub
End Class
