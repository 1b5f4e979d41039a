' Wraps one PregnancyOutcome model for the pregnancy form. The constructor snapshots the model's
' fields into private backing fields, the form reads and edits them through the properties, and
' CopyValues writes them back onto any destination model. The wrapped model reference is shared
' state. The BirthWeight, BirthLength, WeeksGestation and DeliveryType setters also push their
' value into it at once, so those four fields reach the model without CopyValues. Of these, only
' WeeksGestation tolerates a view model built from Nothing.
Imports Microsoft.VisualBasic
Imports System
Imports Tormevo.Model

Public Class PregnancyOutcomeVM



#Region "Constructor"

    ''' <summary>
    ''' Passing Nothing skips the whole load, so every backing field keeps its type default, such as
    ''' 0 for ID and Nothing for the nullable and reference fields.
    ''' </summary>
    Public Sub New(PregnancyOutcome As Model.PregnancyOutcome)
        MyBase.New()
        m_PregnancyOutcome = PregnancyOutcome

        If (Not m_PregnancyOutcome Is Nothing) Then
            m_ID = PregnancyOutcome.ID
            m_ChildID = PregnancyOutcome.ChildID
            m_BirthLength = PregnancyOutcome.BirthLength
            m_BirthWeight = PregnancyOutcome.BirthWeight
            m_DeliveryType = PregnancyOutcome.DeliveryType
            m_HasSmokerInHouse = PregnancyOutcome.HasSmokerInHouse
            m_HospitalDischargeDate = PregnancyOutcome.HospitalDischargeDate
            m_HospitalDischargeWeight = PregnancyOutcome.HospitalDischargeWeight
            m_InfantFetusCount = PregnancyOutcome.InfantFetusCount
            m_IsMeasurementStandard = PregnancyOutcome.IsMeasurementStandard
            m_LastSeenByPhysician = PregnancyOutcome.LastSeenByPhysician
            m_MedicalHome = PregnancyOutcome.MedicalHome
            m_PregnancyBirthResult = PregnancyOutcome.PregnancyBirthResult
            m_WeeksGestation = PregnancyOutcome.WeeksGestation
            m_PregnancyID = PregnancyOutcome.PregnancyID
        End If
    End Sub

    ''' <summary>
    ''' Set only here, and returned unchanged by PregnancyOutcomeModel. Edits made through the four
    ''' mirroring setters are therefore visible on that same instance.
    ''' </summary>
    Private m_PregnancyOutcome As Model.PregnancyOutcome
#End Region

    'Strictly to support pregnancy form since this object is NOT part of patient vm
#Region "Properties not part of patient"

    ''' <summary>
    ''' Gives callers the exact instance passed to the constructor, not a copy holding the current
    ''' view-model values.
    ''' </summary>
    Public ReadOnly Property PregnancyOutcomeModel As PregnancyOutcome
        Get
            Return m_PregnancyOutcome
        End Get
    End Property


    ''' <summary>
    ''' Writes the fifteen loaded fields from the backing fields, including ID and PregnancyID.
    ''' DeliveryDate, SupplementGivenAge and EverBreastfed are not written, so they never leave the
    ''' view model. A destination other than the wrapped model gets the edited values, while the
    ''' wrapped model keeps only what the mirroring setters pushed.
    ''' </summary>
    Public Sub CopyValues(ByVal Desination As PregnancyOutcome)
        With Desination
            .ID = m_ID
            .ChildID = m_ChildID
            .BirthLength = m_BirthLength
            .BirthWeight = m_BirthWeight
            .DeliveryType = m_DeliveryType
            .HasSmokerInHouse = m_HasSmokerInHouse
            .HospitalDischargeDate = m_HospitalDischargeDate
            .HospitalDischargeWeight = m_HospitalDischargeWeight
            .InfantFetusCount = m_InfantFetusCount
            .IsMeasurementStandard = m_IsMeasurementStandard
            .LastSeenByPhysician = m_LastSeenByPhysician
            .MedicalHome = m_MedicalHome
            .PregnancyBirthResult = m_PregnancyBirthResult
            .WeeksGestation = m_WeeksGestation
            .PregnancyID = m_PregnancyID
        End With
    End Sub
#End Region

#Region "(Was) Part of Patient backing store"

    ''' <summary>
    ''' Unlike the four mirroring setters, this setter only changes the backing field, so the change
    ''' reaches a model only through CopyValues.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Private m_ChildID As Integer?
    Public Property ChildID() As Integer?
        Get
            Return m_ChildID
        End Get
        Set(value As Integer?)
            m_ChildID = value
        End Set
    End Property
    Private m_PregnancyBirthResult As Model.Lookup.PregnancyBirthResult
    Public Property PregnancyBirthResult() As Model.Lookup.PregnancyBirthResult
        Get
            Return m_PregnancyBirthResult
        End Get
        Set(value As Model.Lookup.PregnancyBirthResult)
            m_PregnancyBirthResult = value
        End Set
    End Property
    Private m_BirthWeight As Model.Weight
    Public Property BirthWeight() As Model.Weight
        Get
            Return m_BirthWeight
        End Get
        Set(value As Model.Weight)
            m_BirthWeight = value
            ' Pushes the new weight to the wrapped model immediately, with no Nothing check. Set
            ' this only when the view model was built from a real model.
            m_PregnancyOutcome.BirthWeight = m_BirthWeight
        End Set
    End Property
    Private m_BirthLength As Model.Length
    Public Property BirthLength() As Model.Length
        Get
            Return m_BirthLength
        End Get
        Set(value As Model.Length)
            m_BirthLength = value
            ' Mirrors the length to the wrapped model immediately, with the same need for a
            ' non-Nothing model as BirthWeight.
            m_PregnancyOutcome.BirthLength = m_BirthLength
        End Set
    End Property
    Private m_IsMeasurementStandard As Boolean
    Public Property IsMeasurementStandard() As Boolean
        Get
            Return m_IsMeasurementStandard
        End Get
        Set(value As Boolean)
            m_IsMeasurementStandard = value
        End Set
    End Property
    ''' <summary>
    ''' Neither loaded by the constructor nor written by CopyValues, so it starts as Nothing and
    ''' exists only in this view model.
    ''' </summary>
    Private m_DeliveryDate As DateTime?
    Public Property DeliveryDate() As DateTime?
        Get
            Return m_DeliveryDate
        End Get
        Set(value As DateTime?)
            m_DeliveryDate = value
        End Set
    End Property
    Private m_WeeksGestation As Integer?
    Public Property WeeksGestation() As Integer?
        Get
            Return m_WeeksGestation
        End Get
        Set(value As Integer?)
            m_WeeksGestation = value
            ' This is the only mirroring setter that checks for a wrapped model. With none, the
            ' value is kept locally and nothing else happens.
            If (Not m_PregnancyOutcome Is Nothing) Then
                m_PregnancyOutcome.WeeksGestation = value
            End If
        End Set
    End Property
    Private m_InfantFetusCount As Integer?
    Public Property InfantFetusCount() As Integer?
        Get
            Return m_InfantFetusCount
        End Get
        Set(value As Integer?)
            m_InfantFetusCount = value
        End Set
    End Property
    Private m_MedicalHome As Lookup.MedicalHome
    Public Property MedicalHome() As Lookup.MedicalHome
        Get
            Return m_MedicalHome
        End Get
        Set(value As Lookup.MedicalHome)
            m_MedicalHome = value
        End Set
    End Property
    ''' <summary>
    ''' SupplementGivenAge and EverBreastfed behave like DeliveryDate. They start as Nothing and are
    ''' kept only here.
    ''' </summary>
    Private m_SupplementGivenAge As Integer?
    Public Property SupplementGivenAge() As Integer?
        Get
            Return m_SupplementGivenAge
        End Get
        Set(value As Integer?)
            m_SupplementGivenAge = value
        End Set
    End Property
    Private m_EverBreastfed As Boolean?
    Public Property EverBreastfed() As Boolean?
        Get
            Return m_EverBreastfed
        End Get
        Set(value As Boolean?)
            m_EverBreastfed = value
        End Set
    End Property
    Private m_HasSmokerInHouse As Boolean?
    Public Property HasSmokerInHouse() As Boolean?
        Get
            Return m_HasSmokerInHouse
        End Get
        Set(value As Boolean?)
            m_HasSmokerInHouse = value
        End Set
    End Property
    Private m_LastSeenByPhysician As DateTime?
    Public Property LastSeenByPhysician() As DateTime?
        Get
            Return m_LastSeenByPhysician
        End Get
        Set(value As DateTime?)
            m_LastSeenByPhysician = value
        End Set
    End Property
    ''' <summary>
    ''' Although it sits beside BirthWeight, this setter does not mirror to the model, so the change
    ''' needs CopyValues to reach one.
    ''' </summary>
    Private m_HospitalDischargeWeight As Model.Weight
    Public Property HospitalDischargeWeight() As Model.Weight
        Get
            Return m_HospitalDischargeWeight
        End Get
        Set(value As Model.Weight)
            m_HospitalDischargeWeight = value
        End Set
    End Property
    Private m_HospitalDischargeDate As DateTime?
    Public Property HospitalDischargeDate() As DateTime?
        Get
            Return m_HospitalDischargeDate
        End Get
        Set(value As DateTime?)
            m_HospitalDischargeDate = value
        End Set
    End Property
    Private m_DeliveryType As Lookup.DeliveryType
    Public Property DeliveryType() As Lookup.DeliveryType
        Get
            Return m_DeliveryType
        End Get
        Set(value As Lookup.DeliveryType)
            m_DeliveryType = value
            ' Both branches of the If yield the same reference as m_DeliveryType. The model
            ' receives exactly the value set, including Nothing, and the model must not be
            ' Nothing.
            m_PregnancyOutcome.DeliveryType = If(m_DeliveryType Is Nothing, Nothing, m_DeliveryType)
        End Set
    End Property
    ''' <summary>
    ''' Has no public property. It is filled by the constructor and written back by CopyValues, so
    ''' it carries the pregnancy link through unchanged.
    ''' </summary>
    Private m_PregnancyID As Integer?
#End Region

End Class
