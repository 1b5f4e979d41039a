' Wraps a voter-registration model: the constructor stores the given model, Nothing included, in
' the inherited m_LookupBase field, and VoterRegistrationModel returns that same instance typed as
' the model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class VoterRegistration
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property VoterRegistrationModel As Tormevo.Model.Lookup.VoterRegistration
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal VoterRegistrationModel As Tormevo.Model.Lookup.VoterRegistration)
            m_LookupBase = VoterRegistrationModel
        End Sub
#End Region

    End Class
End Namespace
