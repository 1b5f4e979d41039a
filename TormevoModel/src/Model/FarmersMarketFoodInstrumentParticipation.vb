Namespace Tormevo.Model

    ''' <summary>
    ''' The link between a farmers' market participation and one farmers' market food instrument issued
    ''' under it.
    ''' </summary>
    Public Class FarmersMarketFoodInstrumentParticipation
        Inherits ModelBase

        Public Property FarmersMarketParticipationID As Integer
        Public Property FarmersMarketFoodInstrumentID As Integer

    End Class

End Namespace
