' Wraps a child certification age category model as a lookup. The constructor stores the model,
' and the typed property uses DirectCast, which throws if the inherited base holds another type
' and passes Nothing through.
Namespace Lookup
Public Class ChildCertificationAgeCategory 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property ChildCertificationAgeCategoryModel As Tormevo.Model.Lookup.ChildCertificationAgeCategory
		Get
			Return DirectCast(Me.m_LookupBase, Tormevo.Model.Lookup.ChildCertificationAgeCategory)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal ChildCertificationAgeCategoryModel As Tormevo.Model.Lookup.ChildCertificationAgeCategory)
		m_LookupBase = ChildCertificationAgeCategoryModel
	End Sub

#End Region
End Class
End Namespace
