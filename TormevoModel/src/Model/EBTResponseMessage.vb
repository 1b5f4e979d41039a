Namespace Tormevo.Model

    ''' <summary>
    ''' EBT response message: result passed between the view models and the data services.
    ''' </summary>
    Public Class EBTResponseMessage

        Public Property ErrorCode As String
        Public Property IsSuccess As Boolean

        Public Property IsFailure As Boolean

        Public Property IsException As Boolean
    End Class

End Namespace
