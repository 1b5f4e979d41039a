' Wraps a marital-status model for the view layer: the constructor stores the given model in the
' inherited m_LookupBase field, and MaritalStatusModel returns that same instance typed as the
' model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class MaritalStatus
        Inherits LookupBase


#Region "Constructor"
        Public Shadows ReadOnly Property MaritalStatusModel As Tormevo.Model.Lookup.MaritalStatus
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal MaritalStatusModel As Tormevo.Model.Lookup.MaritalStatus)
            m_LookupBase = MaritalStatusModel
        End Sub
#End Region

    End Class
End Namespace
