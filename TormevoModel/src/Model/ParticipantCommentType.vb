Namespace Tormevo.Model

    ''' <summary>The screen area a participant comment belongs to.</summary>
    Public Enum ParticipantCommentType
        Demographics
        FamilyAssessment
        Income
        Health
        Anthro
        EcoSocial
        Dietary
        CertificationSummary
        ReferralProgram
        NutritionEducation
        Breastpump
        AssignedRisk
    End Enum

End Namespace
