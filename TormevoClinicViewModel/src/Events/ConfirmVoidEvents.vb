Namespace Events

    ''' <summary>
    ''' Raised by the void confirmation popup once the food instruments were voided, so the
    ''' delayed-signature list drops the row it voided.
    ''' </summary>
    Public Class ConfirmVoidFIVoidFISuccessfulEvent
        Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)

    End Class

End Namespace

''' <summary>
''' Raised by the farmers market void confirmation popup once its food instruments were voided,
''' so the farmers market delayed-signature list reloads.
''' </summary>
Public Class ConfirmVoidFarmersMarketFIVoidWasSuccessful
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)

End Class
