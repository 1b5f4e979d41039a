' Wraps a SupplementGivenAge model. The constructor copies the model's age in weeks into the
' wrapper once, and the wrapper also holds two infant-age bounds in days that only exist on the
' wrapper.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup

    Public Class SupplementGivenAge
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property SupplementGivenAgeModel() As Tormevo.Model.Lookup.SupplementGivenAge
            Get
                Return m_LookupBase
            End Get
        End Property

        ''' <summary>
        ''' A copy taken in the constructor and not linked to the model afterwards. A Nothing model
        ''' leaves it at 0.
        ''' </summary>
        Private m_SupplementGivenAgeInWeeks As Integer
        Public Property SupplementGivenAgeInWeeks() As Integer
            Get
                Return m_SupplementGivenAgeInWeeks
            End Get
            Set(ByVal value As Integer)
                m_SupplementGivenAgeInWeeks = value
            End Set
        End Property

        ''' <summary>
        ''' Neither bound is set by the constructor, so both stay 0 until assigned.
        ''' </summary>
        Public Property InfantAgeInDaysLowValue() As Integer

        Public Property InfantAgeInDaysHighValue() As Integer

#End Region
        Public Sub New(ByVal SupplementGivenAgeModel As Tormevo.Model.Lookup.SupplementGivenAge)
            m_LookupBase = SupplementGivenAgeModel
            If SupplementGivenAgeModel IsNot Nothing Then
                m_SupplementGivenAgeInWeeks = SupplementGivenAgeModel.SupplementGivenAgeInWeeks
            End If
        End Sub
    End Class


End Namespace
