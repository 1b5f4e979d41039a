Namespace Tormevo.Model

    ''' <summary>
    ''' The parts of a participant's record that comments are kept for; Family.GetParticipantComments
    ''' answers them by this key.
    ''' </summary>
    Public Enum ParticipantCommentType
        Health = 1
        Demographics = 2
        FamilyAssessment = 3
        Income = 4
        Anthro = 5
        EcoSocial = 6
        Dietary = 7
        CertificationSummary = 8
        ReferralProgram = 9
        NutritionEducation = 10
        Breastpump = 11
    End Enum

End Namespace
