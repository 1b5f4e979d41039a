Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market card deactivation record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCardDeactivation
        Inherits ModelBase

    End Class

End Namespace
