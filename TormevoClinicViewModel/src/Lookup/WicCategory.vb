' Wraps a WIC category model and keeps its own editable CategoryCode. It converts in both
' directions: narrowing wraps the given model, and widening builds a new one.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class WicCategory
        Inherits LookupBase
#Region "Constructor"
        Public Shadows ReadOnly Property WicCategoryModel As Tormevo.Model.Lookup.WICCategory
            Get
                Return m_LookupBase
            End Get
        End Property
        Public Sub New(ByVal WICCategoryModel As Tormevo.Model.Lookup.WICCategory)
            m_LookupBase = WICCategoryModel
            ' CategoryCode is read here without a null check, so it is the narrowing operator's
            ' guard that keeps a Nothing model from throwing.
            m_CategoryCode = WICCategoryModel.CategoryCode
        End Sub

        Public Shared Widening Operator CType(ByVal ExistingWicCategory As WicCategory) As Tormevo.Model.Lookup.WICCategory
            If ExistingWicCategory Is Nothing OrElse ExistingWicCategory.m_LookupBase Is Nothing Then
                Return Nothing
            End If
            ' The new model gets only ID and this wrapper's CategoryCode. For example, if a
            ' wrapper is built from a model holding 'A' and its CategoryCode is then set to 'B',
            ' the result holds 'B' while the wrapped model still holds 'A'.
            Dim model = New Tormevo.Model.Lookup.WICCategory
            model.ID = ExistingWicCategory.ID
            model.CategoryCode = ExistingWicCategory.CategoryCode
            Return model
        End Operator

        Public Shared Narrowing Operator CType(ByVal ExistingWicCategory As Tormevo.Model.Lookup.WICCategory) As WicCategory
            If ExistingWicCategory Is Nothing Then
                Return Nothing
            Else
                Return New WicCategory(ExistingWicCategory)
            End If
        End Operator

#End Region
#Region "Properties"
        Private m_CategoryCode As Char
        Public Property CategoryCode As Char
            Get
                Return m_CategoryCode
            End Get
            Set(ByVal value As Char)
                m_CategoryCode = value
            End Set
        End Property

#End Region
    End Class
End Namespace
