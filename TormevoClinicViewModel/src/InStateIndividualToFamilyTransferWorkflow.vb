''' <summary>
''' Moves a participant from one family to another family in the state, step by step.
''' </summary>
Public Class InStateIndividualToFamilyTransferWorkflow
    Inherits ViewModelBase

    ''' <summary>The page that shows this workflow, and the family the participant is transferred from.</summary>
    Private m_Page As InStateIndividualToFamilyTransfer
    Private m_Family As Tormevo.Model.Family

    Public Sub New(Page As InStateIndividualToFamilyTransfer, Family As Tormevo.Model.Family)
        m_Page = Page
        m_Family = Family
    End Sub

    ' The steps' view models the page binds to; each step sets the next one when it is reached.
    Public Property FutureBenefitsTransferConfirmVM As FutureBenefitsTransferConfirm
    Public Property FamilyInformation As FamilyInformation
    Public Property FamilySearch As FamilySearch
    Public Property InStateIndividualToFamilyTransferConfirmVM As InStateIndividualToFamilyTransferConfirm
    Public Property ThreadedCommentsVM As ThreadedComments
    Public Property ResponseMessagePopup As EBTResponseMessagePopup

    ''' <summary>Leaves the transfer and goes back to the previous page.</summary>
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>The participant being moved: the current individual when the transfer started.</summary>
    Public Property IndividualToTransfer As Tormevo.Model.Individual = ParticipantServicesNavigationManager.Current.CurrentIndividual

    ''' <summary>The family the participant moves into, as chosen in the family search.</summary>
    Public Property TargetFamily As Tormevo.Model.Family

    ''' <summary>Moves the participant into a new family at the same clinic.</summary>
    Public ReadOnly Property NewFamilyCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNewFamily, Function() IndividualToTransfer IsNot Nothing)
        End Get
    End Property

    ''' <summary>Moves the participant into the chosen family.</summary>
    Public ReadOnly Property TransferCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnTransfer, Function() IndividualToTransfer IsNot Nothing AndAlso TargetFamily IsNot Nothing AndAlso TargetFamily.ID <> IndividualToTransfer.FamilyID)
        End Get
    End Property

    Private Sub OnNewFamily(Param As Object)
        Dim _NewFamilyID As Integer = IndividualToTransfer.TransferToNewFamily()
        If _NewFamilyID > 0 Then ShowFamily(Tormevo.Model.Family.GetFamily(_NewFamilyID))
    End Sub

    Private Sub OnTransfer(Param As Object)
        If IndividualToTransfer.TransferToFamily(TargetFamily.ID) Then ShowFamily(Tormevo.Model.Family.GetFamily(TargetFamily.ID))
    End Sub

    ''' <summary>Makes the family the participant now belongs to the current one.</summary>
    Private Sub ShowFamily(Family As Tormevo.Model.Family)
        EventAggregatorservice.EventService.GetEvent(Of Events.UpdateCurrentFamilyEvent)().Publish(Family)
    End Sub

End Class
