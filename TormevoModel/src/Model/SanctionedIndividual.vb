Namespace Tormevo.Model

    ''' <summary>
    ''' A family member a case sanction applies to.
    ''' </summary>
    Public Class SanctionedIndividual
        Inherits ModelBase

        Public Property CaseSanctionID As Integer
        Public Property IndividualID As Integer
        ''' <summary>The individual's full name, as the server reads it.</summary>
        Public Property IndividualName As String

        Public Shared Function GetSanctionedIndividualIDs(CaseSanctionID As Integer) As List(Of Integer)
            Return DataServicesFactory.GetFamilyDataservice().GetSanctionedIndividuals(CaseSanctionID).Select(Function(s) s.IndividualID).ToList()
        End Function

        ''' <summary>The names of the individuals the sanction applies to.</summary>
        Public Shared Function GetSanctionedIndividuals(CaseSanctionID As Integer) As List(Of String)
            Return DataServicesFactory.GetFamilyDataservice().GetSanctionedIndividuals(CaseSanctionID).Select(Function(s) s.IndividualName).ToList()
        End Function

        ''' <summary>Makes these individuals, and only these, the ones the sanction applies to.</summary>
        Public Shared Sub SaveSanctionedIndividuals(IndividualIDs As List(Of Integer), CaseSanctionID As Integer)
            DataServicesFactory.GetFamilyDataservice().SaveSanctionedIndividuals(IndividualIDs, CaseSanctionID)
        End Sub

    End Class

End Namespace
