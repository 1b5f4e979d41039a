' Lookup view model for a sanction type. The constructor stores the model in the inherited base,
' and SanctionTypeModel casts it back.
Namespace Lookup
Public Class SanctionType 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property SanctionTypeModel() As Tormevo.Model.Lookup.SanctionType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.SanctionType)
		End Get
	End Property


#End Region

#Region " Constructors "

	Public Sub New(ByVal SanctionTypeModel As Tormevo.Model.Lookup.SanctionType)
		m_LookupBase = SanctionTypeModel
	End Sub

#End Region
End Class
End Namespace
