Namespace Tormevo.Model
    ''' <summary>
    ''' Letter Of Credit record, as the view models read it.
    ''' </summary>
    Public Class LetterOfCredit
        Inherits ModelBase

        Public Property EffectiveDate As Date
        Public Property ReceivedDate As Date
        Public Property TrackingNumber As String
        Public Property AmendmentNumber As String
        Public Property AuthorizedAmount As Decimal
    End Class
End Namespace
