Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market season record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketSeason
        Inherits ModelBase

    End Class

End Namespace
