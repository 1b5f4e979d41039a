Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis FISetting record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysisFISetting
        Inherits ModelBase

        Public Property VendorRiskAnalysisFISettingsToFoodInstrumentTypes As New List(Of VendorRiskAnalysisFISettingsToFoodInstrumentType)
        Public Property EffectiveDate As Date

        ''' <summary>Stores the setting with its food instrument types (a new one when ID is 0) and keeps the ID given.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetVendorDataservice().SaveVendorRiskAnalysisFISetting(Me)
            For Each _Type In VendorRiskAnalysisFISettingsToFoodInstrumentTypes
                _Type.VendorRiskAnalysisFISettingsID = ID
            Next
        End Sub

        ''' <summary>Every food instrument type of the risk analysis, Selected when that setting chose it.</summary>
        Public Shared Function GetFITypesForRiskAnaylsis(Setting As VendorRiskAnalysisFISetting) As List(Of VendorRiskAnalysisFIType)
            Dim _Types = DataServicesFactory.GetVendorDataservice().GetVendorRiskAnalysisFITypes()
            Dim _Chosen = If(Setting Is Nothing OrElse Setting.VendorRiskAnalysisFISettingsToFoodInstrumentTypes Is Nothing, New List(Of Integer),
                             Setting.VendorRiskAnalysisFISettingsToFoodInstrumentTypes.Select(Function(_T) _T.FoodInstrumentTypeID).ToList())
            For Each _Type In _Types
                _Type.Selected = _Chosen.Contains(_Type.ID)
            Next
            Return _Types
        End Function
    End Class
End Namespace
