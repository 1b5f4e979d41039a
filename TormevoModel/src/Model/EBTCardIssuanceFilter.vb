Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card issuance filter: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardIssuanceFilter

        Public Sub New()
        End Sub

        ''' <summary>The cards of the family (not those of its foster children).</summary>
        Public Sub New(Family As Family, IncludeCardIssuances As Boolean, IncludeCardDeactivations As Boolean)
            Me.FamilyID = If(Family Is Nothing, 0, Family.ID)
            Me.IncludeCardIssuances = IncludeCardIssuances
            Me.IncludeCardDeactivations = IncludeCardDeactivations
        End Sub

        ''' <summary>The cards of the foster child.</summary>
        Public Sub New(FosterIndividual As Individual, IncludeCardIssuances As Boolean, IncludeCardDeactivations As Boolean)
            Me.FamilyID = If(FosterIndividual Is Nothing, 0, FosterIndividual.FamilyID)
            Me.FosterIndividualID = If(FosterIndividual Is Nothing, CType(Nothing, Integer?), FosterIndividual.ID)
            Me.IncludeCardIssuances = IncludeCardIssuances
            Me.IncludeCardDeactivations = IncludeCardDeactivations
        End Sub

        ''' <summary>The family whose cards are asked for.</summary>
        Public Property FamilyID As Integer

        ''' <summary>The foster child whose cards are asked for; Nothing for the family's own cards.</summary>
        Public Property FosterIndividualID As Integer?

        ''' <summary>Whether the cards still issued are wanted.</summary>
        Public Property IncludeCardIssuances As Boolean

        ''' <summary>Whether the deactivated cards are wanted.</summary>
        Public Property IncludeCardDeactivations As Boolean


        ''' <summary>Whether the card issuances are asked for.</summary>
        Public Property IncludeIssuances As Boolean
        ''' <summary>Whether the card deactivations are asked for.</summary>
        Public Property IncludeDeactivations As Boolean
    End Class

End Namespace
