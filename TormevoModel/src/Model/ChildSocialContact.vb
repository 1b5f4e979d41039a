Namespace Tormevo.Model

    ''' <summary>
    ''' Child social contact record, as the view models read it.
    ''' </summary>
    Public Class ChildSocialContact
        Inherits SocialContact

        Public Property Child As Individual
        Public Property DidMotherUseAlcoholDrugAbuseDuringRecentPregnancy As Boolean?
        Public Property IsDyadEstablished As Boolean
        Public Property IsMaternalIntellectualDisability As Boolean
        Public Property IsParticipantAbused As Boolean
        Public Property IsParticipantInDayCare As Boolean
        Public Property IsParticipantLimitedInAbilityToFeed As Boolean
        Public Property PhysicalActivity As Lookup.PhysicalActivity
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property TVVideoViewing As Lookup.TVVideoViewing
        Public Property WasMotherWICEligibleButDidNotParticipate As Boolean
        Public Property WasMotherWICParticipantDuringPregnancy As Boolean

        ''' <summary>Copies every value of this contact onto the other (lists and linked records are shared).</summary>
        Public Sub CopyValuesTo(Target As ChildSocialContact)
            For Each [property] In GetType(ChildSocialContact).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

    End Class

End Namespace
