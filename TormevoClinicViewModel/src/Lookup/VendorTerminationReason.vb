Namespace Lookup
''' <summary>
''' Holds a VendorTerminationReason model in the inherited m_LookupBase field, and
''' TerminationReasonModel returns it as its concrete type for callers.
''' </summary>
Public Class VendorTerminationReason
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property TerminationReasonModel() As Tormevo.Model.Lookup.VendorTerminationReason
		Get
			' DirectCast throws InvalidCastException if the stored record is not a
			' VendorTerminationReason.
			Return DirectCast(Me.m_LookupBase, Tormevo.Model.Lookup.VendorTerminationReason)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal TerminationReasonModel As Tormevo.Model.Lookup.VendorTerminationReason)
		' The property reads this field, so passing Nothing makes it return Nothing.
		Me.m_LookupBase = TerminationReasonModel
	End Sub

#End Region
End Class
End Namespace
