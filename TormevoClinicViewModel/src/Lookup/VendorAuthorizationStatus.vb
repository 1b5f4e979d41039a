' Wraps a VendorAuthorizationStatus model. The constructor stores it in the inherited m_LookupBase
' field without a check, and VendorAuthorizationStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class VendorAuthorizationStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property VendorAuthorizationStatusModel() As Tormevo.Model.Lookup.VendorAuthorizationStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal VendorAuthorizationStatusModel As Tormevo.Model.Lookup.VendorAuthorizationStatus)
            m_LookupBase = VendorAuthorizationStatusModel
        End Sub
    End Class
End Namespace
