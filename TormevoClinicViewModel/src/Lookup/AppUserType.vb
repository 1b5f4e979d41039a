' Lookup view model around an app-user-type model. The constructor places the model in the
' inherited base, and AppUserTypeModel returns it through a cast.
Namespace Lookup
Public Class AppUserType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AppUserTypeModel() As Tormevo.Model.Lookup.AppUserType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AppUserType)
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(ByVal AppUserTypeModel As Tormevo.Model.Lookup.AppUserType)
		m_LookupBase = AppUserTypeModel
	End Sub



#End Region
End Class
End Namespace
