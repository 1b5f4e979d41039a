' Wraps a TV and video viewing model: the constructor stores the given model, Nothing included, in
' the inherited m_LookupBase field, and TVVideoViewingModel returns that same instance typed as
' the model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class TVVideoViewing
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property TVVideoViewingModel As Tormevo.Model.Lookup.TVVideoViewing
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal TVVideoviewingModel As Tormevo.Model.Lookup.TVVideoViewing)
            m_LookupBase = TVVideoviewingModel
        End Sub
#End Region

    End Class
End Namespace
