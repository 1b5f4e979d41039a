Namespace Tormevo.Model

    ''' <summary>
    ''' Attachments list: data passed between the view models and the data services.
    ''' </summary>
    Public Class AttachmentsList

    End Class

End Namespace
