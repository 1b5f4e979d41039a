' Wraps a HearingOutcome model. The constructor stores it in the inherited m_LookupBase field
' without a check, and HearingOutcomeModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class HearingOutcome
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property HearingOutcomeModel() As Tormevo.Model.Lookup.HearingOutcome
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal HearingOutcomeModel As Tormevo.Model.Lookup.HearingOutcome)
            m_LookupBase = HearingOutcomeModel
        End Sub
    End Class
End Namespace
