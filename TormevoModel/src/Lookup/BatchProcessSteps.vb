Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' The steps of the batch process groups, by the ID of the batch process that runs each step
    ''' (BatchProcessLog.BatchProcessID).
    ''' </summary>
    Public Enum BatchProcessSteps
        ReadDB = 1
        Calculation = 2
        CalculationFromSpreadsheet = 3
        UpdateDB = 4
        CreateFile = 5
        TransmitFile = 6
        TransmitFileViaFTP = 7
        ReceiveFile = 8
        ProcessIncomingFile = 9
        ProcessBatchFile = 10
        ProcessException = 11
        ProcessExceptions = 12
        RetrieveExceptions = 13
        ReadMQMessage = 14
        ParseMQMessage = 15
    End Enum

End Namespace
