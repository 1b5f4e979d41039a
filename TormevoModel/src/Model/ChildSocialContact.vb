Namespace Tormevo.Model

    ''' <summary>
    ''' Child social contact record, as the view models read it.
    ''' </summary>
    Public Class ChildSocialContact
        Inherits ModelBase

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

    End Class

End Namespace
