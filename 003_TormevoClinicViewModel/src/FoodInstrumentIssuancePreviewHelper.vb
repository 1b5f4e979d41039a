''' <summary>
''' One set of food instruments being prepared for a family member: its first and last days to use,
''' issue date, the names printed on it, and the food issuance aggregated for it.
''' </summary>
Public Class FoodInstrumentIssuancePreviewHelper
        Public Property FDTU As Object

        Public Property LDTU As Object

        Public Property FoodIssuanceAggregationList As List(Of FoodIssuanceAggregationHelper)

        Public Property FirstName As String

        Public Property LastName As String
End Class
