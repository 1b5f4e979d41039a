Namespace Tormevo.Model

    ''' <summary>
    ''' Contact scanned document record, as the view models read it.
    ''' </summary>
    Public Class ContactScannedDocument
        Inherits ModelBase

    End Class

End Namespace
