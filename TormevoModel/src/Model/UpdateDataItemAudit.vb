Namespace Tormevo.Model
    ''' <summary>
    ''' A change made through Update Data Item: the individual, and the value before and after the change (CreatedDate is when it was made).
    ''' </summary>
    Public Class UpdateDataItemAudit
        Inherits ModelBase

        ''' <summary>The individual whose data was changed.</summary>
        Public Property IndividualID As Integer
        ''' <summary>The value before the change, as shown.</summary>
        Public Property ValueBeforeChange As String
        ''' <summary>The value after the change, as shown.</summary>
        Public Property ValueAfterChange As String
    End Class
End Namespace
