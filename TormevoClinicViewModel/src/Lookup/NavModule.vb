' Wraps a NavModule model. The constructor stores it in the inherited m_LookupBase field without a
' check, and NavModuleModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class NavModule
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property NavModuleModel() As Tormevo.Model.Lookup.NavModule
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal NavModuleModel As Tormevo.Model.Lookup.NavModule)
            m_LookupBase = NavModuleModel
        End Sub
    End Class
End Namespace
