''' <summary>
''' One earlier pregnancy as listed in the clinical summary: delivery date, weeks of gestation,
''' birth weight and birth results.
''' </summary>
Public Class PregnancyHistoryItemView
    ''' <summary>The delivery date as the summary prints it.</summary>
    Public Property DeliveryDate As String
    Public Property WeeksGestation As Integer
    ''' <summary>The birth weight as the summary prints it (pounds and ounces).</summary>
    Public Property BirthWeight As String
    Public Property BirthResults As String
End Class
