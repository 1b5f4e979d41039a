' Wraps an InvestigationStatus model. The constructor stores it in the inherited m_LookupBase
' field without a check, and InvestigationStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class InvestigationStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property InvestigationStatusModel() As Tormevo.Model.Lookup.InvestigationStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal InvestigationStatusModel As Tormevo.Model.Lookup.InvestigationStatus)
            m_LookupBase = InvestigationStatusModel
        End Sub
    End Class
End Namespace
