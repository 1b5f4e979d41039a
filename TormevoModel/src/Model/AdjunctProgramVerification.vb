Namespace Tormevo.Model

    ''' <summary>
    ''' What the external adjunct program (for example Medicaid) is asked about one individual:
    ''' the program identifier entered and the person's identifying details.
    ''' </summary>
    Public Class AdjunctProgramVerificationCriteria
        ''' <summary>The individual's identifier in the external program.</summary>
        Public Property ProgramID As String
        Public Property ClinicID As Integer
        Public Property CountyID As Integer?
        Public Property IndividualId As Integer
        Public Property ParticipantID As String
        Public Property ProgramName As String
        Public Property IsMedicaid As Boolean
        Public Property MedicaidNumber As String
        Public Property SSN As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property DateOfBirth As Date
        Public Property Gender As Gender
        Public Property AppUserName As String
    End Class

    ''' <summary>
    ''' The external program's answer: Result 1 enrolled, 2 not enrolled, 0 unknown (partial match,
    ''' Description says why), 3 the program could not be reached.
    ''' </summary>
    Public Class AdjunctProgramVerificationResponse
        Public Property Result As Integer
        Public Property Description As String
    End Class

End Namespace
