Namespace Tormevo.Model

    ''' <summary>
    ''' Food alternating quantity record, as the view models read it.
    ''' </summary>
    Public Class FoodAlternatingQuantity
        Inherits ModelBase

        Public Property FoodClassificationID As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property MaximumQuantity As Integer
        Public Property Month1Quantity As Integer
        Public Property Month2Quantity As Integer

        ''' <summary>Makes these quantities, and only these, the alternating quantities of the food classification.</summary>
        Public Shared Sub SaveAlternatingQuantityDefinition(FoodClassificationID As Integer, Quantities As List(Of FoodAlternatingQuantity))
            DataServicesFactory.GetFoodDataService().SaveAlternatingQuantityDefinition(FoodClassificationID, Quantities)
        End Sub

        ''' <summary>The alternating quantities of the food classification.</summary>
        Public Shared Function GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID As Integer) As List(Of FoodAlternatingQuantity)
            Return DataServicesFactory.GetFoodDataService().GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID)
        End Function


        ''' <summary>
        ''' Alternates the prescribed quantities month by month: where a prescription's food
        ''' classification has an alternating quantity for a prescribed subcategory and the full
        ''' (maximum) quantity is prescribed, the benefit month whose last use date falls in an odd
        ''' calendar month gets Month1Quantity and the others Month2Quantity. Each prescription in
        ''' effect on a day (Item1) belongs to the benefit month of the first last use date on or
        ''' after that day; an adjusted one is replaced by a copy, so a prescription shared by several
        ''' months keeps its own quantities.
        ''' </summary>
        Public Shared Sub ApplyAlternatingQuantityRules(Prescriptions As List(Of Tuple(Of Date, FoodPrescription)), LastUseDates As List(Of Date))
            If Prescriptions Is Nothing OrElse LastUseDates Is Nothing OrElse LastUseDates.Count = 0 Then Return
            Dim rules As New Dictionary(Of Integer, List(Of FoodAlternatingQuantity))
            For i As Integer = 0 To Prescriptions.Count - 1
                Dim onDate = Prescriptions(i).Item1
                Dim prescription = Prescriptions(i).Item2
                If prescription Is Nothing OrElse prescription.FoodPrescriptionDetails Is Nothing Then Continue For
                Dim lastUse = LastUseDates.Where(Function(d) d.Date >= onDate.Date).OrderBy(Function(d) d).Cast(Of Date?)().FirstOrDefault()
                If Not lastUse.HasValue Then Continue For
                If Not rules.ContainsKey(prescription.FoodClassificationID) Then
                    rules(prescription.FoodClassificationID) = If(GetAlternatingQuantitiesByFoodClassificationID(prescription.FoodClassificationID), New List(Of FoodAlternatingQuantity))
                End If
                Dim classificationRules = rules(prescription.FoodClassificationID)
                If classificationRules.Count = 0 Then Continue For
                Dim isFirstMonth = lastUse.Value.Month Mod 2 = 1
                Dim copy As FoodPrescription = Nothing
                For d As Integer = 0 To prescription.FoodPrescriptionDetails.Count - 1
                    Dim detail = prescription.FoodPrescriptionDetails(d)
                    Dim rule = classificationRules.FirstOrDefault(Function(r) r.FoodSubcategoryID = detail.FoodSubcategoryID)
                    If rule Is Nothing OrElse detail.Quantity <> rule.MaximumQuantity Then Continue For
                    If copy Is Nothing Then copy = prescription.CopyWithDetails()
                    copy.FoodPrescriptionDetails(d).Quantity = If(isFirstMonth, rule.Month1Quantity, rule.Month2Quantity)
                Next
                If copy IsNot Nothing Then Prescriptions(i) = New Tuple(Of Date, FoodPrescription)(onDate, copy)
            Next
        End Sub
    End Class

End Namespace
