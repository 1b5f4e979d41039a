Namespace Tormevo.Model

    ''' <summary>
    ''' A check of an individual's Medicaid eligibility (adjunct program verification).
    ''' </summary>
    Public Class MedicaidVerification
        Inherits ModelBase

        Public Property IndividualID As Integer
        Public Property VerifiedByAppUserID As Integer
        Public Property EligibilityFromDate As Date
        Public Property EligibilityToDate As Date
        Public Property MedicaidNumber As String
        Public Property lkAdjunctProofID As Integer?
        ''' <summary>1 when the individual was found eligible, 2 when not.</summary>
        Public Property ctMedicaidVerificationResponseID As Integer?

        Public Shared Function WriteVerificationRecord(Record As MedicaidVerification) As Integer
            Record.ID = DataServicesFactory.GetFamilyDataservice().SaveMedicaidVerification(Record)
            Return Record.ID
        End Function

        ''' <summary>The latest verification of the individual whose eligibility covers today; Nothing when none does.</summary>
        Public Shared Function GetTodayVerificationRecord(IndividualID As Integer) As MedicaidVerification
            Return DataServicesFactory.GetFamilyDataservice().GetMedicaidVerificationForDate(IndividualID, TormevoDate.Today)
        End Function

    End Class

End Namespace
