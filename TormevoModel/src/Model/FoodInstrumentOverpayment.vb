Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument overpayment record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentOverpayment
        Inherits ModelBase

        Public Property AmountOverPS As Decimal?
        Public Property CommunicationSent As String
        Public Property EmailSent As String
        Public Property IsSelected As Boolean
        Public Property PaidDate As Date?
        Public Property PresentmentAmount As Decimal?


        ''' <summary>The food instrument overpaid.</summary>
        Public Property FoodInstrumentID As Integer
        ''' <summary>The serial number of the food instrument overpaid.</summary>
        Public Property SerialNumber As Integer
    End Class

End Namespace
