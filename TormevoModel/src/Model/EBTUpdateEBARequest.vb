Namespace Tormevo.Model

    ''' <summary>
    ''' EBT update EBA request: request passed between the view models and the data services.
    ''' </summary>
    Public Class EBTUpdateEBARequest

        Public Property FamilyIdentifier As String
        Public Property HouseholdStatusID As Integer

    End Class

End Namespace
