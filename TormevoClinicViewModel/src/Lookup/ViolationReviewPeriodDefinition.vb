' Wraps a ViolationReviewPeriodDefinition model. The constructor stores it in the inherited
' m_LookupBase field without a check, and ViolationReviewPeriodDefinitionModel returns whatever
' that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class ViolationReviewPeriodDefinition
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property ViolationReviewPeriodDefinitionModel() As Tormevo.Model.Lookup.ViolationReviewPeriodDefinition
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal ViolationReviewPeriodDefinitionModel As Tormevo.Model.Lookup.ViolationReviewPeriodDefinition)
            m_LookupBase = ViolationReviewPeriodDefinitionModel
        End Sub
    End Class
End Namespace
