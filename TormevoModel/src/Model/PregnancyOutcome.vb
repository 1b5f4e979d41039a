Namespace Tormevo.Model
    ''' <summary>
    ''' Pregnancy Outcome record, as the view models read it.
    ''' </summary>
    Public Class PregnancyOutcome
        Inherits ModelBase

        Public Property BirthWeight As Weight
        Public Property BirthLength As Length

        ''' <summary>The birth weight in grams; Nothing when no birth weight was taken.</summary>
        Public ReadOnly Property BirthWeightInGrams As Decimal?
            Get
                Return If(BirthWeight Is Nothing, CType(Nothing, Decimal?), BirthWeight.TotalWeightInGrams)
            End Get
        End Property

        ''' <summary>The birth length in centimeters; Nothing when no birth length was taken.</summary>
        Public ReadOnly Property BirthLengthInCentimeters As Decimal?
            Get
                Return If(BirthLength Is Nothing, CType(Nothing, Decimal?), BirthLength.TotalCentimeters)
            End Get
        End Property
        Public Property Child As Child
        Public Property PregnancyBirthResult As Lookup.PregnancyBirthResult
        Public Property Pregnancy As Pregnancy
        Public Property WeeksGestation As Integer?
        Public Property DeliveryType As Lookup.DeliveryType
        Public Property ChildID As Integer?
        Public Property HasSmokerInHouse As Boolean
        Public Property HospitalDischargeDate As Date
        Public Property HospitalDischargeWeight As Weight
        Public Property InfantFetusCount As Integer
        Public Property IsMeasurementStandard As Boolean
        Public Property LastSeenByPhysician As String
        Public Property MedicalHome As Lookup.MedicalHome
        Public Property PregnancyID As Integer
        ''' <summary>The child's medical conditions recorded with the outcome.</summary>
        Public Property ChildMedicalHealthConditions As New List(Of ChildMedicalHealthCondition)

        ''' <summary>The children the woman bore as multiples (outcomes of a pregnancy with more than one outcome) that are linked to a child.</summary>
        Public Shared Function GetChildIDsOfMultiples(WomanIndividualID As Integer) As IEnumerable(Of Integer)
            Return Woman.GetAllPregnancies(WomanIndividualID).Where(Function(p) p.PregnancyOutcomes IsNot Nothing AndAlso p.PregnancyOutcomes.Count > 1) _
                .SelectMany(Function(p) p.PregnancyOutcomes).Where(Function(o) o.ChildID.HasValue).Select(Function(o) o.ChildID.Value).ToList()
        End Function

        ''' <summary>Whether an online applicant's infant was taken on (asked again when Nothing).</summary>
        Public Property OnlineApplicantStatus As Lookup.OnlineApplicantStatus

        ''' <summary>
        ''' Ties the pregnancy's outcomes to the woman: each outcome gets the pregnancy, and an
        ''' outcome linked to a child gets that child from the family (or as stored).
        ''' </summary>
        Public Shared Sub ConnectWoman(Pregnancy As Pregnancy, Family As Family, Woman As Woman)
            If Pregnancy Is Nothing Then Return
            Pregnancy.Woman = Woman
            If Woman IsNot Nothing Then Pregnancy.IndividualID = Woman.ID
            For Each outcome As PregnancyOutcome In If(Pregnancy.PregnancyOutcomes, New List(Of PregnancyOutcome))
                outcome.Pregnancy = Pregnancy
                If Not outcome.ChildID.HasValue Then Continue For
                Dim childID As Integer = outcome.ChildID.Value
                Dim member As Individual = If(Family?.AllIndividuals, New List(Of Individual)).FirstOrDefault(Function(i) i.ID = childID)
                If member Is Nothing Then member = Tormevo.Model.Family.GetIndividual(childID)
                outcome.Child = TryCast(member, Child)
            Next
        End Sub

    End Class
End Namespace
