' Wraps a state lookup model and copies its Abbreviation and FIPSCode into properties of its own
' that callers can only read.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class State
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property StateModel As Tormevo.Model.Lookup.State
            Get
                Return m_LookupBase
            End Get
        End Property

        Private m_Abbreviation As String
        Public ReadOnly Property Abbreviation As String
            Get
                Return m_Abbreviation
            End Get
        End Property

        Private m_FIPSCode As Integer
        Public ReadOnly Property FIPSCode As Integer
            Get
                Return m_FIPSCode
            End Get
        End Property

        Public Sub New(ByVal StateModel As Tormevo.Model.Lookup.State)
            m_LookupBase = StateModel
            ' Both copies are guarded, so a Nothing model is accepted and leaves Abbreviation as
            ' Nothing and FIPSCode as 0; either way the values are snapshots that don't follow
            ' later changes to the model.
            If StateModel IsNot Nothing Then m_Abbreviation = StateModel.Abbreviation
            If StateModel IsNot Nothing Then m_FIPSCode = StateModel.FIPSCode
        End Sub
#End Region

    End Class
End Namespace
