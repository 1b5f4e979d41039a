Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Creation status given to new food instruments (ctFICreationStatusID; the
    ''' FICreationStatus code table). 1 is created but not yet issued.
    ''' </summary>
    Public Enum FICreationStatusEnum
        Created = 1
        Issued = 2
    End Enum
End Namespace
