Namespace Tormevo.Model

    ''' <summary>
    ''' Child record, as the view models read it.
    ''' </summary>
    Public Class Child
        Inherits Individual

        Public Property Gender As Gender
        Public Property GenderValue As String
        Public Property IsCategorilyEligible As Boolean
        Public Property PregnancyOutcome As PregnancyOutcome
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property WicCategory As WicCategory
        Public Property CanBeAutoDYADLinked As Boolean

        ''' <summary>The first name followed by the middle initial, e.g. "Ann M".</summary>
        Public ReadOnly Property FirstNameMiddleInitial As String
            Get
                If String.IsNullOrEmpty(MiddleName) Then Return FirstName
                Return FirstName & " " & MiddleName.Substring(0, 1)
            End Get
        End Property

        ''' <summary>Makes the child the outcome of that pregnancy (saved with the family).</summary>
        Public Sub LinkPregnancyOutcome(Outcome As PregnancyOutcome)
            Outcome.Child = Me
            Outcome.ChildID = ID
            PregnancyOutcome = Outcome
        End Sub

        Public Sub UnlinkPregnancyOutcome(Outcome As PregnancyOutcome)
            If Outcome.ChildID = ID Then
                Outcome.Child = Nothing
                Outcome.ChildID = 0
            End If
            If PregnancyOutcome Is Outcome Then PregnancyOutcome = Nothing
        End Sub

        ''' <summary>The child of that individual ID; Nothing when it is no child.</summary>
        Public Shared Function LoadChild(IndividualID As Integer) As Child
            Return TryCast(Family.GetIndividual(IndividualID), Child)
        End Function

    End Class

End Namespace
