Namespace Tormevo.Model

    ''' <summary>
    ''' Child record, as the view models read it.
    ''' </summary>
    Public Class Child
        Inherits ModelBase

        Public Property Application As Application
        Public Property DateOfBirth As String
        Public Property Family As Family
        Public Property FosterCareEntryDate As Date
        Public Property FullName As String
        Public Property Gender As String
        Public Property GenderValue As String
        Public Property IsCategorilyEligible As Boolean
        Public Property IsFosterChild As Boolean
        Public Property PregnancyOutcome As PregnancyOutcome
        Public Property ProofOfFosterCare As Lookup.ProofOfFosterCare
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property WicCategory As WicCategory

    End Class

End Namespace
