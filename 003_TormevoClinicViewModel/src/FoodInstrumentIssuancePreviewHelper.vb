''' <summary>
''' One set of food instruments being prepared for a family member: its first and last days to use,
''' issue date, the names printed on it, and the food issuance aggregated for it.
''' </summary>
Public Class FoodInstrumentIssuancePreviewHelper
End Class
