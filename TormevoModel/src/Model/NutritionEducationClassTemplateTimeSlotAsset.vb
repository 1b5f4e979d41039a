Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Template Time Slot Asset record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassTemplateTimeSlotAsset
    End Class
End Namespace
