Namespace Tormevo.Model

    ''' <summary>
    ''' Certifications, risk codes and the Participant and Program Characteristics (PC) study.
    ''' </summary>
    <ServiceContract()>
    Public Interface ICertificationDataService

        ''' <summary>Creates the PC study data file; True when it was created.</summary>
        <OperationContract()>
        Function ProcessParticipantAndProgramCharacteristicsStudyFile() As Boolean

        ''' <summary>Sends the created PC study data file by FTP; True when it was sent.</summary>
        <OperationContract()>
        Function ProcessParticipantAndProgramCharacteristicsStudyFTP() As Boolean

    End Interface

End Namespace
