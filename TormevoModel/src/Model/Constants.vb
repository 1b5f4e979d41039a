Namespace Tormevo.Model

    ''' <summary>
    ''' Code values shared with the server.
    ''' </summary>
    Public NotInheritable Class Constants

        Private Sub New()
        End Sub

        ''' <summary>IDs of the food instrument creation statuses (FoodInstrument.ctFICreationStatusID).</summary>
        Public Enum CreationStatus
            OrderCreated = 1
        End Enum

    End Class

End Namespace
