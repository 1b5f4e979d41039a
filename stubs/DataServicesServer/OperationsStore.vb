''' <summary>
''' Stand-in for the state database's clinic-operations tables that are not saved records: the
''' document sent for each communication queue entry (by its ID), for the life of the process.
''' </summary>
Friend Module OperationsStore

    Friend ReadOnly SentCommunicationDocuments As New ConcurrentDictionary(Of Integer, String)

End Module
