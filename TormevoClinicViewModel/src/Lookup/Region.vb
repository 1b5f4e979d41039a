' Lookup wrapper for a region model. It is stored in the inherited base and cast back by
' RegionModel.
Namespace Lookup
Public Class Region 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property RegionModel() As Tormevo.Model.Lookup.Region
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.Region)
		End Get
	End Property

	Public Sub New(ByVal RegionModel As Tormevo.Model.Lookup.Region)
		m_LookupBase = RegionModel
	End Sub

#End Region
End Class
End Namespace
