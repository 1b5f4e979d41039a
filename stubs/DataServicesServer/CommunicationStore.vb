''' <summary>
''' Stand-in for the state database's store of sent communications: the document sent for each
''' communication queue entry, by its ID, for the life of the process.
''' </summary>
Friend Module CommunicationStore

    Friend ReadOnly SentCommunicationDocuments As New ConcurrentDictionary(Of Integer, String)

End Module
