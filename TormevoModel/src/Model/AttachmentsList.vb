Namespace Tormevo.Model

    ''' <summary>
    ''' Attachments list: data passed between the view models and the data services.
    ''' </summary>
    Public Class AttachmentsList
        Public Property Name As String
        Public Property Content As Byte()

    End Class

End Namespace
