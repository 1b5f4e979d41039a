Namespace Tormevo.Model

    ''' <summary>
    ''' Alert vendor record, as the view models read it.
    ''' </summary>
    Public Class AlertVendor
        Inherits ModelBase

    End Class

End Namespace
