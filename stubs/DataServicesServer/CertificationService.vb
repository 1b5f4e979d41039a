''' <summary>
''' Stand-in for the certification service's PC study steps: making the data file is recorded in the
''' store, and sending succeeds only while a made file is still unsent.
''' </summary>
Public Class CertificationService
    Implements ICertificationDataService

    Public Function ProcessParticipantAndProgramCharacteristicsStudyFile() As Boolean Implements ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFile
        Return StudyFiles.TryAdd(Date.Now, False)
    End Function

    Public Function ProcessParticipantAndProgramCharacteristicsStudyFTP() As Boolean Implements ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFTP
        For Each made As Date In StudyFiles.Where(Function(f) Not f.Value).Select(Function(f) f.Key).ToList()
            If StudyFiles.TryUpdate(made, True, False) Then Return True
        Next
        Return False
    End Function

End Class
