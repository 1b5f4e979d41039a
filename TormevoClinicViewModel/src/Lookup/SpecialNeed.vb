' Wraps a special-need model: the constructor stores the given model in the inherited m_LookupBase
' field, and SpecialNeedModel returns that same object typed as the model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class SpecialNeed
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property SpecialNeedModel As Tormevo.Model.Lookup.SpecialNeed
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal SpecialNeedModel As Tormevo.Model.Lookup.SpecialNeed)
            m_LookupBase = SpecialNeedModel
        End Sub
#End Region

    End Class
End Namespace
