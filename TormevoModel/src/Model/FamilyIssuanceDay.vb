Namespace Tormevo.Model

    ''' <summary>
    ''' Family issuance day record, as the view models read it.
    ''' </summary>
    Public Class FamilyIssuanceDay
        Inherits ModelBase

        Public Property IssuanceDay As String

    End Class

End Namespace
