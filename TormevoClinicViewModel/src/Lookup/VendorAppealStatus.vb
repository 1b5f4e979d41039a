' Wraps a VendorAppealStatus model. The constructor stores it in the inherited m_LookupBase field
' without a check, and VendorAppealStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class VendorAppealStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property VendorAppealStatusModel() As Tormevo.Model.Lookup.VendorAppealStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal VendorAppealStatusModel As Tormevo.Model.Lookup.VendorAppealStatus)
            m_LookupBase = VendorAppealStatusModel
        End Sub
    End Class
End Namespace
