Namespace Tormevo.Model

    ''' <summary>The kinds of risk factors the assignment engine assigns, one Assign... method each.</summary>
    Public Enum RiskFactorCategory
        ''' <summary>A factor the engine does not assign (assigned by hand only).</summary>
        None = 0
        Anthropometric = 1
        BioChemical = 2
        ClinicalOrMedical = 3
        Dietary = 4
        InappropriateNutritionPractices = 5
        MedicalHealthCondition = 6
        Other = 7
        WomanPregnancyInduced = 8
    End Enum

    ''' <summary>What a risk factor's assignment threshold is compared with.</summary>
    Public Enum RiskMeasure
        ''' <summary>No measure: the threshold is never passed.</summary>
        None = 0
        ''' <summary>The individual's completed months of age today.</summary>
        AgeInMonths = 1
        ''' <summary>The body mass index of the individual's latest height and weight.</summary>
        BMI = 2
        ''' <summary>The weight of the individual's latest height and weight, in kilograms.</summary>
        WeightInKilograms = 3
        ''' <summary>The height of the individual's latest height and weight, in centimetres.</summary>
        HeightInCentimeters = 4
    End Enum

    ''' <summary>
    ''' When the system assigns a risk factor: the measured value (Measure) compared by the
    ''' operator with Value, e.g. BMI greater than 30 or age in months less than 12.
    ''' </summary>
    Public Class RiskFactorAssignmentThreshold

        Public Property Measure As RiskMeasure
        Public Property [Operator] As Lookup.AlgorithmOperator
        Public Property Value As Decimal

        ''' <summary>True when the measured value passes the threshold.</summary>
        Public Function IsPassedBy(MeasuredValue As Decimal) As Boolean
            Return RiskFactorAssignmentEngine.GetOperator([Operator].OperatorNameEnum)(MeasuredValue, Value)
        End Function

    End Class

    ''' <summary>
    ''' Assigns the system risk factors of an individual: a stored risk factor of the asked category is
    ''' assigned when the individual's measured value passes its AssignmentThreshold. Factors with no
    ''' threshold, and measures the individual has no value for, are not assigned.
    ''' </summary>
    Public Class RiskFactorAssignmentEngine

        ''' <summary>The comparison an operator stands for: (measured value, threshold value) to whether it passes.</summary>
        Public Shared Function GetOperator(OperatorName As Lookup.AlgorithmOperatorName) As Func(Of Decimal, Decimal, Boolean)
            Select Case OperatorName
                Case Lookup.AlgorithmOperatorName.Equal
                    Return Function(a, b) a = b
                Case Lookup.AlgorithmOperatorName.NotEqual
                    Return Function(a, b) a <> b
                Case Lookup.AlgorithmOperatorName.GreaterThan
                    Return Function(a, b) a > b
                Case Lookup.AlgorithmOperatorName.GreaterThanOrEqual
                    Return Function(a, b) a >= b
                Case Lookup.AlgorithmOperatorName.LessThan
                    Return Function(a, b) a < b
                Case Lookup.AlgorithmOperatorName.LessThanOrEqual
                    Return Function(a, b) a <= b
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(OperatorName))
            End Select
        End Function

        ''' <summary>The individual's value of the measure; Nothing when it has none (no birth date, no height and weight).</summary>
        Public Shared Function GetMeasuredValue(Individual As Individual, Measure As RiskMeasure) As Decimal?
            If Measure = RiskMeasure.None Then Return Nothing
            If Measure = RiskMeasure.AgeInMonths Then
                If Individual.DateOfBirth = Date.MinValue Then Return Nothing
                Return New Age(Individual.DateOfBirth, TormevoDate.Today.Date).AgeInMonths
            End If
            Dim height As Decimal
            Dim weight As Decimal
            If TypeOf Individual Is Woman Then
                Dim latest = If(DataServicesFactory.GetCertificationDataService().GetWomanAnthropometricContacts(Individual.ID), New List(Of WomanAnthropometricContact)) _
                    .Where(Function(c) c.Height IsNot Nothing AndAlso c.Weight IsNot Nothing).OrderByDescending(Function(c) c.MeasurementDate).ThenByDescending(Function(c) c.ID).FirstOrDefault()
                If latest Is Nothing Then Return Nothing
                height = latest.Height.TotalCentimeters
                weight = latest.Weight.TotalWeightInKiloGrams
            Else
                Dim latest = If(DataServicesFactory.GetCertificationDataService().GetChildAnthropometricContacts(Individual.ID), New List(Of ChildAnthropometricContact)) _
                    .OrderByDescending(Function(c) c.MeasurementDate).ThenByDescending(Function(c) c.ID).FirstOrDefault()
                If latest Is Nothing Then Return Nothing
                height = latest.HeightInCentimeters
                weight = latest.WeightInGrams / 1000D
            End If
            If height <= 0 OrElse weight <= 0 Then Return Nothing
            Select Case Measure
                Case RiskMeasure.WeightInKilograms
                    Return weight
                Case RiskMeasure.HeightInCentimeters
                    Return height
                Case Else
                    Return Math.Round(weight / ((height / 100D) * (height / 100D)), 1)
            End Select
        End Function

        ''' <summary>The stored risk factors of the category whose threshold the individual's measured value passes.</summary>
        Public Function AssignRiskFactors(Category As RiskFactorCategory, Individual As Individual) As IList(Of RiskFactor)
            Dim assigned As New List(Of RiskFactor)
            If Individual Is Nothing Then Return assigned
            Dim measured As New Dictionary(Of RiskMeasure, Decimal?)
            For Each factor In If(DataServicesFactory.GetCertificationDataService().GetRiskFactors(), New List(Of RiskFactor))
                If factor.RiskFactorCategory <> Category OrElse factor.AssignmentThreshold Is Nothing OrElse factor.AssignmentThreshold.Operator Is Nothing OrElse
                   factor.AssignmentThreshold.Operator.OperatorNameEnum = Lookup.AlgorithmOperatorName.None Then Continue For
                If factor.RiskCode IsNot Nothing AndAlso Not factor.RiskCode.IsActive Then Continue For
                Dim measure = factor.AssignmentThreshold.Measure
                If Not measured.ContainsKey(measure) Then measured(measure) = GetMeasuredValue(Individual, measure)
                Dim value = measured(measure)
                If value.HasValue AndAlso factor.AssignmentThreshold.IsPassedBy(value.Value) Then assigned.Add(factor)
            Next
            Return assigned
        End Function

        Public Function AssignAnthropometricRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.Anthropometric, Individual)
        End Function

        Public Function AssignBioChemicalRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.BioChemical, Individual)
        End Function

        Public Function AssignClinicalOrMedicalRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.ClinicalOrMedical, Individual)
        End Function

        Public Function AssignDietaryRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.Dietary, Individual)
        End Function

        Public Function AssignInappropriateNutritionPracticesRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.InappropriateNutritionPractices, Individual)
        End Function

        Public Function AssignMedicalHealthCondRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.MedicalHealthCondition, Individual)
        End Function

        Public Function AssignOtherRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.Other, Individual)
        End Function

        ''' <summary>
        ''' The pregnancy-induced factors, for a woman only: a pregnant one (IsPregnancy, or her WIC
        ''' category is Pregnant); none for anyone else.
        ''' </summary>
        Public Function AssignWomanPregnancyInducedRiskFactors(Individual As Individual, IsPregnancy As Boolean) As IList(Of RiskFactor)
            Dim woman = TryCast(Individual, Woman)
            If woman Is Nothing OrElse Not (IsPregnancy OrElse woman.WicCategory = WicCategory.Pregnant) Then Return New List(Of RiskFactor)
            Return AssignRiskFactors(RiskFactorCategory.WomanPregnancyInduced, Individual)
        End Function

        ''' <summary>The assigned factors that make the individual high risk: those whose risk code is high risk.</summary>
        Public Function FindHighRiskFactors(Individual As Individual, IsPregnancy As Boolean, AssignedRiskFactors As List(Of RiskFactor)) As List(Of RiskFactor)
            If AssignedRiskFactors Is Nothing Then Return New List(Of RiskFactor)
            Return AssignedRiskFactors.Where(Function(f) f.RiskCode IsNot Nothing AndAlso f.RiskCode.IsHighRisk).ToList()
        End Function

    End Class

End Namespace
