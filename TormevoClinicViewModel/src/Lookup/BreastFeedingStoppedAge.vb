' Wraps a BreastFeedingStoppedAge model. The constructor copies the model's age in weeks into the
' wrapper once, and the wrapper also keeps two infant-age bounds in days that exist only on the
' wrapper.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup

    Public Class BreastFeedingStoppedAge
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property BreastFeedingStoppedAgeModel() As Tormevo.Model.Lookup.BreastFeedingStoppedAge
            Get
                Return m_LookupBase
            End Get
        End Property


        ''' <summary>
        ''' A copy taken once in the constructor, so later edits here do not reach the model. A
        ''' Nothing model leaves it at 0.
        ''' </summary>
        Private m_BreastFeedingStoppedAgeInWeeks As Integer
        Public Property BreastFeedingStoppedAgeInWeeks() As Integer
            Get
                Return m_BreastFeedingStoppedAgeInWeeks
            End Get
            Set(ByVal value As Integer)
                m_BreastFeedingStoppedAgeInWeeks = value
            End Set
        End Property


        ''' <summary>
        ''' The constructor never sets these bounds, so both start at 0 until a caller assigns them.
        ''' </summary>
        Public Property InfantAgeInDaysLowValue() As Integer
        Public Property InfantAgeInDaysHighValue() As Integer

#End Region
        Public Sub New(ByVal BreastFeedingStoppedAgeModel As Tormevo.Model.Lookup.BreastFeedingStoppedAge)
            m_LookupBase = BreastFeedingStoppedAgeModel
            If BreastFeedingStoppedAgeModel IsNot Nothing Then
                m_BreastFeedingStoppedAgeInWeeks = BreastFeedingStoppedAgeModel.BreastFeedingStoppedAgeInWeeks
            End If
        End Sub
    End Class


End Namespace
