Namespace Tormevo.Model

    ''' <summary>
    ''' An asset booked for a nutrition education class.
    ''' </summary>
    Public Class NutritionEducationClassAsset
        Inherits ModelBase

        Public Property Asset As Asset
        Public Property AssetID As Integer
        Public Property NutritionEducationClassID As Integer
        ''' <summary>The asset's master calendar day booking the class holds; Nothing when none.</summary>
        Public Property MasterCalendarDayAssetID As Integer?

    End Class

End Namespace
