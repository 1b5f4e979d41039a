Namespace Tormevo.Model

    ''' <summary>
    ''' Child record, as the view models read it.
    ''' </summary>
    Public Class Child
        Inherits Individual

        Public Property Gender As String
        Public Property GenderValue As String
        Public Property IsCategorilyEligible As Boolean
        Public Property PregnancyOutcome As PregnancyOutcome
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property WicCategory As WicCategory


        ''' <summary>The child of that individual ID; Nothing when it is no child.</summary>
        Public Shared Function LoadChild(IndividualID As Integer) As Child
            Return TryCast(Family.GetIndividual(IndividualID), Child)
        End Function

    End Class

End Namespace
