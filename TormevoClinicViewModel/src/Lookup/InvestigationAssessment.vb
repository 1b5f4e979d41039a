' Wraps an InvestigationAssessment model. The constructor stores it in the inherited m_LookupBase
' field without a check, and InvestigationAssessmentModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class InvestigationAssessment
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property InvestigationAssessmentModel() As Tormevo.Model.Lookup.InvestigationAssessment
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal InvestigationAssessmentModel As Tormevo.Model.Lookup.InvestigationAssessment)
            m_LookupBase = InvestigationAssessmentModel
        End Sub
    End Class
End Namespace
