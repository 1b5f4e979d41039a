Namespace Tormevo.Model

    ''' <summary>
    ''' Adjunct detail record, as the view models read it.
    ''' </summary>
    Public Class AdjunctDetail
        Inherits ModelBase

        Public Property AdjunctProgram As AdjunctProgram
        Public Property AdjunctProgramID As Integer
        Public Property AdjunctProof As Lookup.AdjunctProof
        Public Property ExternalProgramIdentifier As String
        Public Property IndividualFullName As String
        Public Property IndividualID As Integer
        Public Property IsEligible As Boolean
        Public Property IsVerified As Boolean
        Public Property VerificationDate As Date
        Public Property VerifiedByAppUserID As Integer
        Public Property WICCategory As Lookup.WICCategory
        Public Property ctWICCategoryID As Integer

    End Class

End Namespace
