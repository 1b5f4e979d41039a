Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth Portal Data record, as the view models read it.
    ''' </summary>
    Public Class TelehealthPortalData
        Public Property FamilyDemographic As String
        Public Property DiscussionFreeFormTopic As String
        Public Property ParticipantDemographics As String
        Public Property DietHealthList As String
        Public Property DiscussionCategoryTopicsList As String
        Public Property NewFamilyMembers As String
        Public Property FamilyAssessmentList As String
        Public Property AnthroLabSourceText As String
        Public Property HealthInformationList As String
        Public Property EcoSocialList As String
    End Class
End Namespace
