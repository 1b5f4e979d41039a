Namespace Tormevo.Model

    ''' <summary>
    ''' Communication functional area record, as the view models read it.
    ''' </summary>
    Public Class CommunicationFunctionalArea
        Inherits ModelBase

        Public Property Name As String

    End Class

End Namespace
