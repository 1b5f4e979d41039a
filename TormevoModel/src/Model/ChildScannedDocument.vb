Namespace Tormevo.Model

    ''' <summary>
    ''' Child scanned document record, as the view models read it.
    ''' </summary>
    Public Class ChildScannedDocument
        Inherits ModelBase

    End Class

End Namespace
