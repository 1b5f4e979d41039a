Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update EBA request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateEBARequest

        Public Property FamilyIdentifier As String
        Public Property HouseholdStatusID As Integer


        Public Sub New()
        End Sub

        ''' <summary>An account update for the mock participant's household at that clinic (certified, as a fictional participant of a compliance or educational buy is).</summary>
        Public Sub New(Clinic As Clinic, Participant As MockParticipant)
            Me.ClinicID = If(Clinic Is Nothing, 0, Clinic.ID)
            Me.FamilyIdentifier = Participant.FamilyIdentifier
            Me.HouseholdStatusID = Enums.HouseholdStatus.CERTIFIED
        End Sub

        ''' <summary>The clinic asking.</summary>
        Public Property ClinicID As Integer
    End Class

End Namespace
