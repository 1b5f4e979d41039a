Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy detail record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyDetail
        Inherits ModelBase

    End Class

End Namespace
