Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market participation record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketParticipation
        Inherits ModelBase

    End Class

End Namespace
