' Wraps a physical-activity model: the constructor stores the given model, Nothing included, in
' the inherited m_LookupBase field, and PhysicalActivityModel returns that same object with its
' specific type.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class PhysicalActivity
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property PhysicalActivityModel As Tormevo.Model.Lookup.PhysicalActivity
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal PhysicalActivityModel As Tormevo.Model.Lookup.PhysicalActivity)
            m_LookupBase = PhysicalActivityModel
        End Sub
#End Region

    End Class
End Namespace
