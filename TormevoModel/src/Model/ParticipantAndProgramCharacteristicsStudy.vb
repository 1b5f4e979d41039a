Namespace Tormevo.Model

    ''' <summary>
    ''' The state's answers to the Participant and Program Characteristics (PC) study worksheet.
    ''' </summary>
    Public NotInheritable Class ParticipantAndProgramCharacteristicsStudy

        Private Sub New()
        End Sub

        ''' <summary>The worksheet answers saved so far; empty before the first save.</summary>
        Public Shared Function GetAssessmentAnswers() As List(Of AssessmentAnswer)
            Return DataServicesFactory.GetCertificationDataService().GetStudyAssessmentAnswers()
        End Function

        ''' <summary>Saves the answers, replacing any saved earlier for the same questions; True once saved.</summary>
        Public Shared Function AddOrUpdateAssessmentAnswers(Answers As List(Of AssessmentAnswer)) As Boolean
            Return DataServicesFactory.GetCertificationDataService().SaveStudyAssessmentAnswers(Answers)
        End Function

    End Class

End Namespace
