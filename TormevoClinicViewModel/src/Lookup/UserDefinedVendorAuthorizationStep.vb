' Wraps a UserDefinedVendorAuthorizationStep model. The constructor stores it in the inherited
' m_LookupBase field without a check, and UserDefinedVendorAuthorizationStepModel returns whatever
' that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class UserDefinedVendorAuthorizationStep
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property UserDefinedVendorAuthorizationStepModel() As Tormevo.Model.Lookup.UserDefinedVendorAuthorizationStep
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal UserDefinedVendorAuthorizationStepModel As Tormevo.Model.Lookup.UserDefinedVendorAuthorizationStep)
            m_LookupBase = UserDefinedVendorAuthorizationStepModel
        End Sub
    End Class
End Namespace
