Namespace Tormevo.Model

    ''' <summary>
    ''' EBT unlock PIN request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUnlockPINRequest

        Public Property FamilyIdentifier As String

    End Class

End Namespace
