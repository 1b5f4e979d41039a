' Wraps an analysis report type model as a lookup and adds conversions in both directions.
' Converting to the model builds a fresh object from the wrapper's ID and Name instead of
' returning the stored one. Converting from a model wraps it in a new view model.
Namespace Lookup

Public Class LocalAgencyAndClinicAnalysisReportType
	Inherits LookupBase

	Public ReadOnly Property LocalAgencyAndClinicAnalysisReportTypeModel() As Tormevo.Model.Lookup.LocalAgencyAndClinicAnalysisReportType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.LocalAgencyAndClinicAnalysisReportType)
		End Get
	End Property

	Public Sub New(ByVal LocalAgencyAndClinicAnalysisReportTypeModel As Tormevo.Model.Lookup.LocalAgencyAndClinicAnalysisReportType)
		m_LookupBase = LocalAgencyAndClinicAnalysisReportTypeModel
	End Sub

	Public Shared Widening Operator CType(ByVal ExistingLocalAgencyAndClinicAnalysisReportType As LocalAgencyAndClinicAnalysisReportType) As Tormevo.Model.Lookup.LocalAgencyAndClinicAnalysisReportType
		' A Nothing wrapper or a wrapper with no stored base yields Nothing. Otherwise only ID and
		' Name are copied, so any other model fields keep their defaults and edits to the result
		' do not reach the wrapped model.
		If ExistingLocalAgencyAndClinicAnalysisReportType Is Nothing OrElse ExistingLocalAgencyAndClinicAnalysisReportType.m_LookupBase Is Nothing Then Return Nothing
		Dim NewLocalAgencyAndClinicAnalysisReportType As New Tormevo.Model.Lookup.LocalAgencyAndClinicAnalysisReportType With {.ID = ExistingLocalAgencyAndClinicAnalysisReportType.ID}
		NewLocalAgencyAndClinicAnalysisReportType.Name = ExistingLocalAgencyAndClinicAnalysisReportType.Name
		Return NewLocalAgencyAndClinicAnalysisReportType
	End Operator

	Public Shared Narrowing Operator CType(ByVal ExistingLocalAgencyAndClinicAnalysisReportType As Tormevo.Model.Lookup.LocalAgencyAndClinicAnalysisReportType) As LocalAgencyAndClinicAnalysisReportType
		' Under Option Strict On this narrowing conversion needs an explicit CType. A Nothing
		' model gives Nothing instead of a wrapper around Nothing.
		If ExistingLocalAgencyAndClinicAnalysisReportType Is Nothing Then Return Nothing
		Return New LocalAgencyAndClinicAnalysisReportType(ExistingLocalAgencyAndClinicAnalysisReportType)
	End Operator

End Class
End Namespace
