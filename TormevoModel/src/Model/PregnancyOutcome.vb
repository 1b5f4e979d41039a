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
        Public Property WeeksGestation As String
        Public Property DeliveryType As Lookup.DeliveryType
        Public Property ChildID As Integer
        Public Property HasSmokerInHouse As Boolean
        Public Property HospitalDischargeDate As Date
        Public Property HospitalDischargeWeight As Weight
        Public Property InfantFetusCount As Integer
        Public Property IsMeasurementStandard As Boolean
        Public Property LastSeenByPhysician As String
        Public Property MedicalHome As Lookup.MedicalHome
        Public Property PregnancyID As Integer
    End Class
End Namespace
