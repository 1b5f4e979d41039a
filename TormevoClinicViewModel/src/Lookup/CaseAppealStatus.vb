Namespace Lookup
''' <summary>
''' Wraps a CaseAppealStatus model: the constructor stores it in the inherited m_LookupBase field,
''' and CaseAppealStatusModel casts it back.
''' </summary>
Public Class CaseAppealStatus
    Inherits LookupBase

#Region " Properties "

	''' <summary>
	''' Throws InvalidCastException if m_LookupBase holds another lookup type.
	''' </summary>
	Public ReadOnly Property CaseAppealStatusModel() As Tormevo.Model.Lookup.CaseAppealStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CaseAppealStatus)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal CaseAppealStatusModel As Tormevo.Model.Lookup.CaseAppealStatus)
		' Nothing is stored as given, so the property then returns Nothing rather than throwing.
		m_LookupBase = CaseAppealStatusModel
	End Sub

#End Region
End Class
End Namespace
