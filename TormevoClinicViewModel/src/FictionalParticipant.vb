''' <summary>
''' Popup that sets up a mock participant for generating vendor test food instruments: its first and last name, family
''' identifier and clinic, saved as a participant of the page's kind (educational or compliance buy).
''' </summary>
Public Class FictionalParticipant
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    Private ReadOnly m_Parent As VendorFoodInstrumentGeneration
    Private m_Clinics As IList(Of Model.Clinic)

    ''' <summary>
    ''' Parent is the food instrument generation screen; an edit starts from its selected participant,
    ''' at that participant's clinic, an add from a new one.
    ''' </summary>
    Public Sub New(Parent As VendorFoodInstrumentGeneration)
        m_Parent = Parent
        MockParticipantModel = If(Parent.IsEditExistingParticipant, Parent.SelectedFictionalParticipant, New Model.MockParticipant)
        If Parent.IsEditExistingParticipant Then SelectedClinic = Clinics.FirstOrDefault(Function(c) c.ID = MockParticipantModel.ClinicID)
    End Sub

    ''' <summary>Creates or updates the participant's EBT account (EBA); True when it succeeded.</summary>
    Public Property EBTUpdateEBA As Func(Of Boolean)

    ''' <summary>The mock participant being added or edited.</summary>
    Public Property MockParticipantModel As Model.MockParticipant

    ''' <summary>The clinic the mock participant is enrolled at.</summary>
    Public Property SelectedClinic As Model.Clinic

    ''' <summary>The active clinics, one of which the participant is enrolled at; read once.</summary>
    Public ReadOnly Property Clinics As IList(Of Model.Clinic)
        Get
            If m_Clinics Is Nothing Then m_Clinics = Model.Clinic.GetAllClinics(False)
            Return m_Clinics
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Saves the participant as one of the page's kind once every field is given; the popup closes first, so a failed
    ''' EBT account update (an EBT clinic's participant needs one) shows its message and opens it again unsaved. The
    ''' page's list of participants is read again.
    ''' </summary>
    Private Sub OnSave(Value As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        IsValidationErrorSummaryVisible = Not IsValid
        If Not IsValid Then Return

        MockParticipantModel.ClinicID = SelectedClinic.ID
        MockParticipantModel.IsEducationalBuy = m_Parent.IsEducationalBuy
        ShowPopup = False
        If SelectedClinic.IsEBTEnabled.GetValueOrDefault() AndAlso Not EBTUpdateEBA.Invoke() Then Return
        MockParticipantModel.Save()
        If m_Parent.IsEducationalBuy Then
            m_Parent.GetFictioanlParticipantsForEducationalBuy()
        Else
            m_Parent.GetFictioanlParticipantsForCompliance()
        End If
    End Sub

    Private Sub OnCancel(Value As Object)
        ShowPopup = False
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        If String.IsNullOrWhiteSpace(MockParticipantModel.FirstName) Then AddValidationError("FirstName", StringTable.EducationalBuy.ValidationErrorMessages.FirstName, MessageType.Erratum)
        If String.IsNullOrWhiteSpace(MockParticipantModel.LastName) Then AddValidationError("LastName", StringTable.EducationalBuy.ValidationErrorMessages.LastName, MessageType.Erratum)
        If String.IsNullOrWhiteSpace(MockParticipantModel.FamilyIdentifier) Then AddValidationError("FamilyIdentifier", StringTable.EducationalBuy.ValidationErrorMessages.FamilyID, MessageType.Erratum)
        If SelectedClinic Is Nothing Then AddValidationError("SelectedClinic", StringTable.EducationalBuy.ValidationErrorMessages.SelectedClinic, MessageType.Erratum)
    End Sub
End Class
