' Wraps a WICTaskStatus model. The constructor stores it in the inherited m_LookupBase field
' without a check, and WICTaskStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class WicTaskStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property WICTaskStatusModel() As Tormevo.Model.Lookup.WICTaskStatus
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal WICTaskStatusModel As Tormevo.Model.Lookup.WICTaskStatus)
            m_LookupBase = WICTaskStatusModel
        End Sub
    End Class
End Namespace
