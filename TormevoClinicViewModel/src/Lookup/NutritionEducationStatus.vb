' Wraps a nutrition-education-status model: the constructor stores the given model in the
' inherited m_LookupBase field, and NutritionEducationStatusModel returns that same object typed
' as the model, so both share one instance.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class NutritionEducationStatus
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property NutritionEducationStatusModel As Tormevo.Model.Lookup.NutritionEducationStatus
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal NutritionEducationStatusModel As Tormevo.Model.Lookup.NutritionEducationStatus)
            m_LookupBase = NutritionEducationStatusModel
        End Sub
#End Region

    End Class
End Namespace
