' Wraps a nutrition-education-type model: the constructor keeps the given model in the inherited
' m_LookupBase field, and NutritionEducationTypeModel hands back that same instance, so changes to
' it are seen by both.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class NutritionEducationType
        Inherits LookupBase
#Region "Constructor"
        Public Shadows ReadOnly Property NutritionEducationTypeModel As Tormevo.Model.Lookup.NutritionEducationType
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal NutritionEducationTypeModel As Tormevo.Model.Lookup.NutritionEducationType)
            m_LookupBase = NutritionEducationTypeModel
        End Sub
#End Region

    End Class
End Namespace
