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

        ''' <summary>Asks the external adjunct program whether the individual is enrolled in it.</summary>
        Public Shared Function VerifyExternalAdjunctProgramParticipation(Criteria As AdjunctProgramVerificationCriteria) As AdjunctProgramVerificationResponse
            Return DataServicesFactory.GetCertificationDataService().VerifyExternalAdjunctProgramParticipation(Criteria)
        End Function

    End Class

End Namespace
