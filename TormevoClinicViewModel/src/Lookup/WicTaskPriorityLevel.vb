' Wraps a WICTaskPriorityLevel model. The constructor stores it in the inherited m_LookupBase
' field without a check, and WICTaskPriorityLevelModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class WicTaskPriorityLevel
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property WICTaskPriorityLevelModel() As Tormevo.Model.Lookup.WICTaskPriorityLevel
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region


#Region "Methods"
        Public Sub New(ByVal WICTaskPriorityLevelModel As Tormevo.Model.Lookup.WICTaskPriorityLevel)
            m_LookupBase = WICTaskPriorityLevelModel
        End Sub
#End Region

    End Class
End Namespace
