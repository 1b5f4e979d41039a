Namespace Tormevo.Model
    ''' <summary>
    ''' The kind of a stored document file (a scanned document).
    ''' </summary>
    Public Enum TormevoFileType
        Other
    End Enum
End Namespace
