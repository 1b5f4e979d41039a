' Lookup wrapper for a dispose-reason model. The constructor stores it, and DisposeReasonModel
' reads it back with DirectCast.
Namespace Lookup
Public Class DisposeReason 
    Inherits LookupBase

    Public ReadOnly Property DisposeReasonModel() As Tormevo.Model.Lookup.DisposeReason
        Get
            Return DirectCast(m_LookupBase, Tormevo.Model.Lookup.DisposeReason)
        End Get
    End Property

    Public Sub New(DisposeReasonModel As Tormevo.Model.Lookup.DisposeReason)
        m_LookupBase = DisposeReasonModel
    End Sub

End Class
End Namespace
