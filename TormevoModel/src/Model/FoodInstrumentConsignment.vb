Namespace Tormevo.Model

    ''' <summary>
    ''' The serial numbers of food instruments a server hands out.
    ''' </summary>
    Public NotInheritable Class FoodInstrumentConsignment

        Private Sub New()
        End Sub

        ''' <summary>Reserves a block of that many serial numbers on the server; returns the first of them.</summary>
        Public Shared Function UpdateFoodInstrumentConsignment(ServerID As Integer, Count As Integer) As Decimal
            Return DataServicesFactory.GetFoodDataService().ReserveFoodInstrumentSerialNumbers(ServerID, Count)
        End Function

    End Class

End Namespace
