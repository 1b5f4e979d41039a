' Asks the user to confirm voiding a list of food instruments that is passed in at construction.
' UserMessage puts their numbers into the confirmation text. Continue marks each instrument with
' creation status 4, saves the list through FoodIssuance, and then publishes navigation to
' "PrepareFoodInstruments". Cancel only publishes a navigate-back event.
Imports System.Windows.Input
Imports Tormevo.Model

Public Class VoidPrintingFoodInstrumentsConfirmation
    Inherits ViewModelBase

    Private m_FoodInstruments As List(Of FoodInstrument)

#Region "Property Definitions"

    Public ReadOnly Property ContinueCommand As ICommand
        Get
            ' Each read of the property builds a new RelayCommand.
            Dim action As New Action(Of Object)(AddressOf OnContinue)
            Return New RelayCommand(action)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Dim action As New Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(action)
        End Get
    End Property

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

    Public ReadOnly Property UserMessage As String
        Get
            Dim strfoodInstruments As String = FoodInstrument.CreateFINumberString(m_FoodInstruments)
            Return String.Format(StringTable.Food.FoodInstrument.InformationMessages.VoidPendingFoodInstrumentsConfirmation, strfoodInstruments)
        End Get
    End Property

#End Region

#Region " Commands "

    Private Sub OnCancel(value As Object)
        ' Close the popup
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnContinue(value As Object)
        ' Update the Food Instrument(s) to be voided
        For Each foodInstrument In m_FoodInstruments
            ' The status is changed in memory first, because the save below persists the list
            ' exactly as it is modified here.
            foodInstrument.ctFICreationStatusID = 4
        Next

        ' Save the changes to the Food Instruments
        FoodIssuance.SaveOrUpdateFoodInstrumentsList(m_FoodInstruments)

        ' Navigate back to preparing the food instruments
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.ParticipantServicesNavigateEvent).Publish("PrepareFoodInstruments")
    End Sub

#End Region

#Region " Constructors "

    Public Sub New(ByVal foodInstruments As List(Of FoodInstrument))

        ' Only the reference is stored, so the caller's list also sees the status changes.
        ' OnContinue loops over it with no null check.
        Me.m_FoodInstruments = foodInstruments

    End Sub

#End Region

End Class
