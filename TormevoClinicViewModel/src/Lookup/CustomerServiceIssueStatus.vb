' Wraps a CustomerServiceIssueStatus model. The constructor stores it in the inherited
' m_LookupBase field without checking for Nothing, and CustomerServiceIssueStatusModel returns
' that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class CustomerServiceIssueStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property CustomerServiceIssueStatusModel() As Tormevo.Model.Lookup.CustomerServiceIssueStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal CustomerServiceIssueStatusModel As Tormevo.Model.Lookup.CustomerServiceIssueStatus)
            m_LookupBase = CustomerServiceIssueStatusModel
        End Sub
    End Class
End Namespace
