' Wraps an InventorySurveyAssessment model and exposes its IsPass flag as a read-write property
' that works directly on the stored model.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class InventorySurveyAssessment
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property InventorySurveyAssessmentModel() As Tormevo.Model.Lookup.InventorySurveyAssessment
            Get
                Return m_LookupBase
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the model's own IsPass, so a change here shows through
        ''' InventorySurveyAssessmentModel. It throws if the field holds Nothing or a different
        ''' model type.
        ''' </summary>
        Public Property IsPass As Boolean
            Get
                Return CType(m_LookupBase, Tormevo.Model.Lookup.InventorySurveyAssessment).IsPass
            End Get
            Set
                CType(m_LookupBase, Tormevo.Model.Lookup.InventorySurveyAssessment).IsPass = Value
            End Set
        End Property

#End Region
        Public Sub New(ByVal InventorySurveyAssessmentModel As Tormevo.Model.Lookup.InventorySurveyAssessment)
            m_LookupBase = InventorySurveyAssessmentModel
        End Sub
    End Class
End Namespace
