''' <summary>
''' Previews the food instruments about to be issued and applies the food distribution rules to
''' them.
''' </summary>
Public Class FoodInstrumentsPreview
End Class
