' Presents a monitoring-visit type model as a lookup. The constructor stores the model in the
' inherited base, and MonitoringVisitTypeModel recovers it through a cast.
Namespace Lookup
Public Class MonitoringVisitType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property MonitoringVisitTypeModel() As Tormevo.Model.Lookup.MonitoringVisitType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.MonitoringVisitType)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal MonitoringVisitTypeModel As Tormevo.Model.Lookup.MonitoringVisitType)
		m_LookupBase = MonitoringVisitTypeModel
	End Sub

#End Region
End Class
End Namespace
