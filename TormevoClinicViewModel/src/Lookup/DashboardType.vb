' Wraps a dashboard-type model as a lookup. The lowercase dashboardtype property returns the
' stored base cast to the model type, or Nothing if none was given.
Namespace Lookup
Public Class DashboardType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property dashboardtype() As Tormevo.Model.Lookup.DashboardType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.DashboardType)
		End Get
	End Property

#End Region

#Region " Constructors "
	Public Sub New(ByVal dashboardtype As Tormevo.Model.Lookup.DashboardType)
        m_LookupBase = dashboardtype
    End Sub
#End Region
End Class
End Namespace
