Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument rejection record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentRejection
        Inherits ModelBase

        Public Property RejectedDate As Date
        Public Property lkFIRejectedReasonID As Integer

    End Class

End Namespace
