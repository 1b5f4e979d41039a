' Wraps a VendorAppealOutcome model. The constructor stores it in the inherited m_LookupBase field
' without a check, and VendorAppealOutcomeModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class VendorAppealOutcome
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property VendorAppealOutcomeModel() As Tormevo.Model.Lookup.VendorAppealOutcome
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal VendorAppealOutcomeModel As Tormevo.Model.Lookup.VendorAppealOutcome)
            m_LookupBase = VendorAppealOutcomeModel
        End Sub
    End Class
End Namespace
