Namespace Tormevo.Model

    ''' <summary>
    ''' Family issuance day record, as the view models read it.
    ''' </summary>
    Public Class FamilyIssuanceDay
        Inherits ModelBase

        Public Property IssuanceDay As String

        ''' <summary>The family the issuance day is set for.</summary>
        Public Property FamilyID As Integer

    End Class

End Namespace
