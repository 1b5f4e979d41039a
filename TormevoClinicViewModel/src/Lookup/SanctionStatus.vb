' Gives a sanction-status model the lookup shape. The constructor stores the model in the
' inherited base, and SanctionStatusModel returns it cast to its type.
Namespace Lookup
Public Class SanctionStatus
    Inherits LookupBase

#Region " Properties "

    Public ReadOnly Property SanctionStatusModel() As Tormevo.Model.Lookup.SanctionStatus
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.SanctionStatus)
        End Get
    End Property

#End Region
#Region " Constructors "

    Public Sub New(ByVal SanctionStatusModel As Tormevo.Model.Lookup.SanctionStatus)
        m_LookupBase = SanctionStatusModel
	End Sub

#End Region
End Class
End Namespace
