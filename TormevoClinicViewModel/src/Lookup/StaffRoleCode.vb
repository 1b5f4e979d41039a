' Wraps a StaffRoleCode model. The constructor stores it in the inherited m_LookupBase field
' without a check, and StaffRoleCodeModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class StaffRoleCode
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property StaffRoleCodeModel() As Tormevo.Model.Lookup.StaffRoleCode
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal StaffRoleCodeModel As Tormevo.Model.Lookup.StaffRoleCode)
            m_LookupBase = StaffRoleCodeModel
        End Sub
    End Class
End Namespace
