' Wraps a MonitoringVisitStatus model, which is stored in and read back from the inherited
' m_LookupBase field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup

Namespace Lookup
	Public Class MonitoringVisitStatus
		Inherits LookupBase

#Region " Properties "

		Public ReadOnly Property MonitoringVisitStatusModel() As Tormevo.Model.Lookup.MonitoringVisitStatus
			Get
				Return m_LookupBase
			End Get
		End Property

#End Region
		Public Sub New(ByVal MonitoringVisitStatusModel As Tormevo.Model.Lookup.MonitoringVisitStatus)
			m_LookupBase = MonitoringVisitStatusModel
		End Sub
	End Class
End Namespace
