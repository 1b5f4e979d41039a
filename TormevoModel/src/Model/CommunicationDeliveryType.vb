Namespace Tormevo.Model

    ''' <summary>
    ''' How a communication is delivered: by e-mail, by post, or printed to be handed over.
    ''' </summary>
    Public Enum CommunicationDeliveryType
        Email = 1
        Mail = 2
        Print = 3
    End Enum

End Namespace
