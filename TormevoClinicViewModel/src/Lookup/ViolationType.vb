' Wraps a ViolationType model, which is stored in and read back from the inherited m_LookupBase
' field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
Public Class ViolationType
    Inherits LookupBase

#Region " Properties "

    Public ReadOnly Property ViolationTypeModel() As Tormevo.Model.Lookup.ViolationType
        Get
            Return m_LookupBase
        End Get
    End Property
#End Region
    Public Sub New(ByVal ViolationTypeModel As Tormevo.Model.Lookup.ViolationType)
        m_LookupBase = ViolationTypeModel
    End Sub
End Class
End Namespace
