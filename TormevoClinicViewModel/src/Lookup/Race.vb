' Wraps a Race lookup model: the constructor keeps the given model in the inherited m_LookupBase
' field, and RaceModel returns that same object with its specific type.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class Race
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property RaceModel As Tormevo.Model.Lookup.Race
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal RaceModel As Tormevo.Model.Lookup.Race)
            m_LookupBase = RaceModel
        End Sub
#End Region

    End Class
End Namespace
