Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Social Contact record, as the view models read it.
    ''' </summary>
    Public Class WomanSocialContact
        Public Property IsParticipantLimitedInAbilityToFeed As Boolean
        Public Property Woman As Woman
        Public Property IsDietarySupplementTakenDuringPregnancy As Pregnancy
        Public Property IsParticipantAbused As Boolean
        Public Property IsMaternalIntellectualDisability As Boolean
        Public Property ScannedDocuments As List(Of ScannedDocument)
    End Class
End Namespace
