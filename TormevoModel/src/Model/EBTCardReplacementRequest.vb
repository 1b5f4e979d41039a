Namespace Tormevo.Model

    ''' <summary>
    ''' EBT card replacement request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTCardReplacementRequest

        Public Property FamilyIdentifier As String

    End Class

End Namespace
