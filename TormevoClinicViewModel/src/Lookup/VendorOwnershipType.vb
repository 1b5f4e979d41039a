' Wraps a VendorOwnershipType model and exposes two of its settings as read-write properties that
' work directly on the stored model.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
	Public Class VendorOwnershipType
		Inherits LookupBase

#Region " Properties "

		Public ReadOnly Property VendorOwnershipTypeModel() As Tormevo.Model.Lookup.VendorOwnershipType
			Get
				Return m_LookupBase
			End Get
		End Property

		''' <summary>
		''' Reads and writes the model's own IsCorporate, so a change shows through
		''' VendorOwnershipTypeModel. It throws if the field holds Nothing or another model type.
		''' </summary>
		Public Property IsCorporate As Boolean

			Get
				Return CType(m_LookupBase, Tormevo.Model.Lookup.VendorOwnershipType).IsCorporate
			End Get

			Set(ByVal Value As Boolean)
				CType(m_LookupBase, Tormevo.Model.Lookup.VendorOwnershipType).IsCorporate = Value
			End Set

		End Property

		''' <summary>
		''' Passes the nullable value through both ways, so Nothing is stored and returned as
		''' Nothing rather than turned into False.
		''' </summary>
		Public Property RequireTotalOwnership As Nullable(Of Boolean)
			Get
				Return CType(m_LookupBase, Tormevo.Model.Lookup.VendorOwnershipType).RequireTotalOwnership
			End Get
			Set(ByVal value As Nullable(Of Boolean))
				CType(m_LookupBase, Tormevo.Model.Lookup.VendorOwnershipType).RequireTotalOwnership = value
			End Set
		End Property

#End Region
		Public Sub New(ByVal VendorOwnershipTypeModel As Tormevo.Model.Lookup.VendorOwnershipType)
			m_LookupBase = VendorOwnershipTypeModel
		End Sub
	End Class
End Namespace
