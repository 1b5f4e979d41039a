Namespace Tormevo.Model

    ''' <summary>
    ''' Child anthropometric contact history item record, as the view models read it.
    ''' </summary>
    Public Class ChildAnthropometricContactHistoryItem
        Inherits ModelBase

        Public Property ActualWeightGain As Object
        Public Property Contact As Object
        Public Property CurrentAnthropometricContact As Object
        Public Property ExpectedWeightGain As Weight
        Public Property IncrementalWeightGain As Object
        ''' <summary>The incremental gain is kept as a size; this says it was a loss.</summary>
        Public Property IsIncrementalWeightGainNegative As Boolean
        Public Property PreviousChildAnthropometricContact As ChildAnthropometricContact

        Public Sub New()
        End Sub

        ''' <summary>A history row over that contact.</summary>
        Public Sub New(Contact As ChildAnthropometricContact)
            Me.Contact = Contact
            CurrentAnthropometricContact = Contact
        End Sub

    End Class

End Namespace
