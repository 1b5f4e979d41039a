' Wraps a PreferredMethodOfContact model. The constructor stores it in the inherited m_LookupBase
' field without a check, and PreferredMethodOfContactModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class PreferredMethodOfContact
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property PreferredMethodOfContactModel() As Tormevo.Model.Lookup.PreferredMethodOfContact
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal PreferredMethodOfContactModel As Tormevo.Model.Lookup.PreferredMethodOfContact)
            m_LookupBase = PreferredMethodOfContactModel
        End Sub
    End Class
End Namespace
