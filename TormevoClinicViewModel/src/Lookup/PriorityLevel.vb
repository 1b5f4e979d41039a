' Wraps a priority-level model and keeps its Priority number in a field of its own, which callers
' can only read.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class PriorityLevel
        Inherits LookupBase


#Region "Constructor"
        Public Shadows ReadOnly Property PriorityLevelModel As Tormevo.Model.Lookup.PriorityLevel
            Get
                Return m_LookupBase
            End Get
        End Property

        Private m_PriorityLevel As Integer
        Public ReadOnly Property Priority As Integer
            Get
                Return m_PriorityLevel
            End Get
        End Property

        Public Sub New(ByVal PriorityLevelModel As Tormevo.Model.Lookup.PriorityLevel)
            m_LookupBase = PriorityLevelModel
            ' Priority is copied once, so later changes to the model don't show through this
            ' property; a Nothing model throws a NullReferenceException here.
            m_PriorityLevel = PriorityLevelModel.Priority
        End Sub
#End Region

    End Class
End Namespace
