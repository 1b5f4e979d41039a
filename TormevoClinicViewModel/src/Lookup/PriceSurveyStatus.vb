' Wraps a PriceSurveyStatus model. The constructor stores it in the inherited m_LookupBase field
' without a check, and PriceSurveyStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class PriceSurveyStatus
        Inherits LookupBase

#Region " Properties "


        Public ReadOnly Property PriceSurveyStatusModel() As Tormevo.Model.Lookup.PriceSurveyStatus
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region
        Public Sub New(ByVal PriceSurveyStatus As Tormevo.Model.Lookup.PriceSurveyStatus)
            m_LookupBase = PriceSurveyStatus
        End Sub

    End Class
End Namespace
