Namespace Tormevo.Model
    ''' <summary>
    ''' Woman Social Contact record, as the view models read it.
    ''' </summary>
    Public Class WomanSocialContact
        Inherits SocialContact
        Public Property IsParticipantLimitedInAbilityToFeed As Boolean
        Public Property Woman As Woman
        Public Property IsDietarySupplementTakenDuringPregnancy As Boolean
        Public Property IsParticipantAbused As Boolean
        Public Property IsMaternalIntellectualDisability As Boolean
        Public Property ScannedDocuments As List(Of ScannedDocument)
        ''' <summary>Copies every value of this contact onto the other (lists and linked records are shared).</summary>
        Public Sub CopyValuesTo(Target As WomanSocialContact)
            For Each [property] In GetType(WomanSocialContact).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

    End Class
End Namespace
