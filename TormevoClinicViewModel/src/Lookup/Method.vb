' Wraps a Method lookup model: the constructor keeps the given model in the inherited m_LookupBase
' field, and MethodModel returns that same object with its specific type.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class Method
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property MethodModel As Tormevo.Model.Lookup.Method
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal MethodModel As Tormevo.Model.Lookup.Method)
            m_LookupBase = MethodModel
        End Sub
#End Region

    End Class
End Namespace
