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
    Public Sub New()
    End Sub

    ''' <summary>The row of a past pregnancy: its delivery date, and the weeks, weight and result of its outcomes.</summary>
    Public Sub New(ByVal Pregnancy As Model.Pregnancy)
        DeliveryDate = If(Pregnancy.DeliveryDate.HasValue, Pregnancy.DeliveryDate.Value.ToShortDateString(), String.Empty)
        Dim outcomes As List(Of Model.PregnancyOutcome) = If(Pregnancy.PregnancyOutcomes, New List(Of Model.PregnancyOutcome))
        Dim first As Model.PregnancyOutcome = outcomes.FirstOrDefault()
        If first IsNot Nothing Then
            WeeksGestation = first.WeeksGestation.GetValueOrDefault()
            If first.BirthWeight IsNot Nothing Then BirthWeight = String.Format("{0} lb, {1} oz", first.BirthWeight.Pounds, first.BirthWeight.Ounces)
        End If
        BirthResults = String.Join(", ", outcomes.Where(Function(_O) _O.PregnancyBirthResult IsNot Nothing).Select(Function(_O) _O.PregnancyBirthResult.Name))
    End Sub

End Class
