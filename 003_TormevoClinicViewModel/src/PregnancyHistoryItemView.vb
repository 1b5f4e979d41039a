''' <summary>
''' One earlier pregnancy as listed in the clinical summary: delivery date, weeks of gestation,
''' birth weight and birth results.
''' </summary>
Public Class PregnancyHistoryItemView
End Class
