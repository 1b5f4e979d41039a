''' <summary>
''' Stand-in for the state database's clinic-operations tables that are not saved records: the
''' document sent for each communication queue entry (by its ID) and the label sheets labels are
''' printed on, for the life of the process.
''' </summary>
Friend Module OperationsStore

    Friend ReadOnly SentCommunicationDocuments As New ConcurrentDictionary(Of Integer, String)

    Friend ReadOnly PrintLabelTypes As New List(Of Lookup.PrintLabelType)

End Module
