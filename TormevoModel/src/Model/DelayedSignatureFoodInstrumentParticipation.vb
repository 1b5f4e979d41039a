Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature food instrument participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureFoodInstrumentParticipation
        Inherits ModelBase

        Public Property DelayedSignatureParticipation As DelayedSignatureParticipation
        Public Property FoodInstrument As FoodInstrument
        Public Property FoodInstrumentID As Integer
        Public Property FoodInstrumentParticipation As Object

    End Class

End Namespace
