Namespace Tormevo.Model

    ''' <summary>
    ''' Child anthropometric contact history item record, as the view models read it.
    ''' </summary>
    Public Class ChildAnthropometricContactHistoryItem
        Inherits ModelBase

        Public Property ActualWeightGain As Object
        Public Property Contact As Object
        Public Property CurrentAnthropometricContact As Object
        Public Property IncrementalWeightGain As Object
        Public Property PreviousChildAnthropometricContact As String

    End Class

End Namespace
