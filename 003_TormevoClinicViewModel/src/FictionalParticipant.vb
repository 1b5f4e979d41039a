''' <summary>
''' Popup that sets up a mock participant for generating vendor test food instruments.
''' </summary>
Public Class FictionalParticipant
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Parent is the food instrument generation screen; an edit starts from its selected participant,
    ''' an add from a new one.
    ''' </summary>
    Public Sub New(Parent As VendorFoodInstrumentGeneration)
        MockParticipantModel = If(Parent.IsEditExistingParticipant, Parent.SelectedFictionalParticipant, New Model.MockParticipant)
    End Sub

    ''' <summary>Creates or updates the participant's EBT account (EBA); True when it succeeded.</summary>
    Public Property EBTUpdateEBA As Func(Of Boolean)

    ''' <summary>The mock participant being added or edited.</summary>
    Public Property MockParticipantModel As Model.MockParticipant

    ''' <summary>The clinic the mock participant is enrolled at.</summary>
    Public Property SelectedClinic As Model.Clinic

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
