Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy food instrument detail record, as the view models read it.
    ''' </summary>
    Public Class ComplianceBuyFoodInstrumentDetail
        Inherits ModelBase

    End Class

End Namespace
