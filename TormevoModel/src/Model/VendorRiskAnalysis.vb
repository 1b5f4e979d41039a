Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysis
        Inherits ModelBase

        Public Property StartDate As Date?
        Public Property EndDate As Date?
        Public Property AnalysisDate As Date
        Public Property VendorRiskAnalysisSettingsID As Integer
        Public Property VendorRiskAnalysisFISettingsID As Integer
        Public Property VendorToVendorRiskAnalysis As List(Of VendorToVendorRiskAnalysis)

        ''' <summary>
        ''' The risk settings of that ID (the current ones when ID is Nothing), each indicator's
        ''' Code made from CodeFormat and its number (e.g. "TIP: {0}" gives "TIP: 1"); Nothing when
        ''' there are none.
        ''' </summary>
        Public Shared Function GetRiskSettings(ID As Integer?, CodeFormat As String) As VendorRiskAnalysisSetting
            Dim setting = DataServicesFactory.GetVendorDataservice().GetVendorRiskAnalysisSetting(ID)
            If setting Is Nothing Then Return Nothing
            For i = 0 To VendorRiskAnalysisSetting.RiskIndicators.Length - 1
                GetType(VendorRiskAnalysisSetting).GetProperty(VendorRiskAnalysisSetting.RiskIndicators(i) & "Code").SetValue(setting, String.Format(CodeFormat, i + 1))
            Next
            Return setting
        End Function

        Public Shared Function GetVendorRiskAnalysisByID(ID As Integer) As VendorRiskAnalysis
            Return DataServicesFactory.GetVendorDataservice().GetVendorRiskAnalysis(ID)
        End Function

        ''' <summary>The vendor's row in that analysis; Nothing when the vendor was not analysed.</summary>
        Public Shared Function GetVendorToVendorRiskAnalysisByRiskAnalysisID(VendorRiskAnalysisID As Integer, VendorID As Integer) As VendorToVendorRiskAnalysis
            Return DataServicesFactory.GetVendorDataservice().GetVendorToVendorRiskAnalysis(VendorRiskAnalysisID, VendorID)
        End Function

        ''' <summary>The food-instrument setting in effect today (the latest one that took effect); Nothing when there is none.</summary>
        Public Shared Function GetCurrentFITypeSettings() As VendorRiskAnalysisFISetting
            Return DataServicesFactory.GetVendorDataservice().GetCurrentVendorRiskAnalysisFISetting()
        End Function

        ''' <summary>
        ''' Scores the vendors the filter selects: one row per vendor with its total high-risk
        ''' score, whether that reaches the settings' threshold and whether the vendor is under
        ''' investigation.
        ''' </summary>
        Public Shared Function RunAnalysis(Filter As VendorHighRiskAnalysisFilter) As List(Of VendorToVendorRiskAnalysis)
            Return DataServicesFactory.GetVendorDataservice().RunVendorRiskAnalysis(Filter)
        End Function

        ''' <summary>Stores the analysis with its vendor rows (a new one when ID is 0) and keeps the ID given.</summary>
        Public Sub SaveRiskAnalysis()
            ID = DataServicesFactory.GetVendorDataservice().SaveVendorRiskAnalysis(Me)
        End Sub

        ''' <summary>Opens an investigation of each of those vendors, from this analysis.</summary>
        Public Sub CreateInvestigations(VendorIDs As List(Of Integer))
            DataServicesFactory.GetVendorDataservice().CreateRiskAnalysisInvestigations(ID, VendorIDs, AppUser.LoggedInUserID)
        End Sub
    End Class
End Namespace
