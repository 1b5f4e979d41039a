' Wraps an altitude blood-work adjustment model for lookup use. It adds a Description that
' tolerates a missing model and a shared shortcut to the adjustment list held by ConfigurationVM.
Namespace Lookup
Public Class AltitudeBloodWorkAdjustment
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AltitudeBloodWorkAdjustmentModel() As Tormevo.Model.Lookup.AltitudeBloodWorkAdjustment
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AltitudeBloodWorkAdjustment)
		End Get
	End Property

	Public ReadOnly Property Description() As String
		Get
			' When no model was stored, callers get an empty string rather than Nothing. A base of
			' the wrong type still throws in the cast first.
			Return If(AltitudeBloodWorkAdjustmentModel IsNot Nothing, AltitudeBloodWorkAdjustmentModel.Description, "")
		End Get
	End Property


	''' <summary>The configured adjustments (ConfigurationVM's list).</summary>
	Public Shared ReadOnly Property AltitudeBloodWorkAdjustments() As IList(Of AltitudeBloodWorkAdjustment)
		Get
			Return ConfigurationVM.AltitudeBloodWorkAdjustments
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal AltitudeBloodWorkAdjustment As Tormevo.Model.Lookup.AltitudeBloodWorkAdjustment)
		m_LookupBase = AltitudeBloodWorkAdjustment
	End Sub

#End Region
End Class
End Namespace
