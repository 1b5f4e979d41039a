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

End Class
