' Wraps a migrant-status model: the constructor stores it, without a check, in the inherited
' m_LookupBase field, and MigrantStatusModel returns that same object typed as the model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class MigrantStatus
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property MigrantStatusModel As Tormevo.Model.Lookup.MigrantStatus
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal MigrantStatusModel As Tormevo.Model.Lookup.MigrantStatus)
            m_LookupBase = MigrantStatusModel
        End Sub
#End Region

    End Class
End Namespace
