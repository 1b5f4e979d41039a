Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Template Time Slot Special Need record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassTemplateTimeSlotSpecialNeed
    End Class
End Namespace
