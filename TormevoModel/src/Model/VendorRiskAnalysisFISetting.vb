Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis FISetting record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysisFISetting
        Inherits ModelBase

        Public Property VendorRiskAnalysisFISettingsToFoodInstrumentTypes As String
        Public Property EffectiveDate As Date
    End Class
End Namespace
