' Wraps an outreach individual communication preference model as a lookup. It also carries a
' separate integer ID property.
Namespace Lookup
Public Class OutreachIndividualCommunicationPreference
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property OutreachIndividualCommunicationPreferenceModel() As Tormevo.Model.Lookup.OutreachIndividualCommunicationPreference
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.OutreachIndividualCommunicationPreference)
		End Get
	End Property

	''' <summary>
	''' This auto-property has its own backing field and is never set from the model, so it stays 0
	''' until a caller assigns it.
	''' </summary>
	Public Property OutreachIndividualCommunicationPreferenceID() As Integer

#End Region
#Region " Constructors "

	Public Sub New(ByVal OutreachIndividualCommunicationPreferenceModel As Tormevo.Model.Lookup.OutreachIndividualCommunicationPreference)
		m_LookupBase = OutreachIndividualCommunicationPreferenceModel
	End Sub

#End Region
End Class
End Namespace
