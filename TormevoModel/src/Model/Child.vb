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

    End Class

End Namespace
