Partial Public Class Menu

    ' The navigation commands are created on first read and then shared.
    Private m_NavigateCommand As ICommand
    Private m_ParticipantServicesNavigateCommand As ICommand
    Private m_VendorServicesNavigateCommand As ICommand
    Private m_VendorCommunicationTemplatesNavigateCommand As ICommand
    Private m_ManageVendorAssessmentQuestionNavigateCommand As ICommand

End Class
