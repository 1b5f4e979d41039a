''' <summary>
''' Map of one table of the FNS-798 report: which data fills which cell.
''' </summary>
Public Class TableMap
    Inherits ViewModelBase
End Class
