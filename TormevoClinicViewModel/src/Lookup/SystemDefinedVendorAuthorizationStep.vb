' Wraps a SystemDefinedVendorAuthorizationStep model. The constructor stores it in the inherited
' m_LookupBase field without a check, and SystemDefinedVendorAuthorizationStepModel returns
' whatever that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class SystemDefinedVendorAuthorizationStep
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property SystemDefinedVendorAuthorizationStepModel() As Tormevo.Model.Lookup.SystemDefinedVendorAuthorizationStep
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal SystemDefinedVendorAuthorizationStepModel As Tormevo.Model.Lookup.SystemDefinedVendorAuthorizationStep)
            m_LookupBase = SystemDefinedVendorAuthorizationStepModel
        End Sub
    End Class
End Namespace
