' Wraps a sanction-term model as a lookup and exposes its day count. The day count is read from a
' value captured at construction.
Namespace Lookup
Public Class SanctionTerm
    Inherits LookupBase

#Region " Member Variables "
	Private m_Days As Integer
#End Region
#Region " Properties "

    Public ReadOnly Property SanctionTermModel() As Tormevo.Model.Lookup.SanctionTerm
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.SanctionTerm)
        End Get
	End Property

	Public ReadOnly Property Days() As Integer
		Get
			Return Me.m_Days
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal SanctionTermModel As Tormevo.Model.Lookup.SanctionTerm)
		m_LookupBase = SanctionTermModel
		' Days is copied here rather than read live from the model. A Nothing model therefore
		' throws NullReferenceException during construction.
		m_Days = SanctionTermModel.Days
	End Sub

#End Region
End Class
End Namespace
