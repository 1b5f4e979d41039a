' Wraps a NutritionEducationClassMode model. The constructor stores it in the inherited
' m_LookupBase field without a check, and NutritionEducationClassModeModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class NutritionEducationClassMode
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property NutritionEducationClassModeModel() As Tormevo.Model.Lookup.NutritionEducationClassMode
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal NutritionEducationClassModeModel As Tormevo.Model.Lookup.NutritionEducationClassMode)
            m_LookupBase = NutritionEducationClassModeModel
        End Sub
    End Class
End Namespace
