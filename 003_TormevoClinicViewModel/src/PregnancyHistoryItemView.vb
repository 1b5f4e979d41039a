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

    ''' <summary>
    ''' The row of an earlier pregnancy: its delivery date, and from its first outcome the weeks of
    ''' gestation, the birth weight and the birth result; outcomes beyond the first are listed in
    ''' BirthResults too.
    ''' </summary>
    Public Sub New(ByVal Pregnancy As Tormevo.Model.Pregnancy)
        If Pregnancy.DeliveryDate.HasValue Then DeliveryDate = Pregnancy.DeliveryDate.Value.ToShortDateString()
        Dim _Outcomes = If(Pregnancy.PregnancyOutcomes, New List(Of Tormevo.Model.PregnancyOutcome))
        Dim _First = _Outcomes.FirstOrDefault()
        If _First IsNot Nothing Then
            Dim _Weeks As Integer
            If Integer.TryParse(_First.WeeksGestation, _Weeks) Then WeeksGestation = _Weeks
            If _First.BirthWeight IsNot Nothing Then
                BirthWeight = String.Format("{0} lb {1} oz", CInt(Math.Floor(_First.BirthWeight.Pounds)), _First.BirthWeight.Ounces)
            End If
        End If
        BirthResults = String.Join(", ", _Outcomes.Where(Function(_Outcome) _Outcome.PregnancyBirthResult IsNot Nothing).Select(Function(_Outcome) _Outcome.PregnancyBirthResult.Name))
    End Sub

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
