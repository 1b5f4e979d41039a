' Wraps a medical-home model for the view layer and converts in both directions: narrowing from
' the model wraps the given instance, while widening back builds a fresh model instead of
' returning the wrapped one.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class MedicalHome
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property MedicalHomeModel As Tormevo.Model.Lookup.MedicalHome
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal MedicalHomeModel As Tormevo.Model.Lookup.MedicalHome)
            m_LookupBase = MedicalHomeModel
        End Sub

        ''' <summary>A new model carrying the ID and Name; Nothing converts to Nothing.</summary>
        Public Shared Widening Operator CType(ByVal ExistingMedicalHome As MedicalHome) As Tormevo.Model.Lookup.MedicalHome
            If ExistingMedicalHome Is Nothing OrElse ExistingMedicalHome.LookupBaseModel Is Nothing Then Return Nothing
            ' Only ID and Name are set on the new object, so edits made to the result never reach
            ' the model this wrapper holds.
            Return New Tormevo.Model.Lookup.MedicalHome With {.ID = ExistingMedicalHome.ID, .Name = ExistingMedicalHome.Name}
        End Operator

        ''' <summary>Wraps the model given; Nothing converts to Nothing.</summary>
        Public Shared Narrowing Operator CType(ByVal ExistingMedicalHome As Tormevo.Model.Lookup.MedicalHome) As MedicalHome
            If ExistingMedicalHome Is Nothing Then Return Nothing
            Return New MedicalHome(ExistingMedicalHome)
        End Operator
#End Region

    End Class
End Namespace
