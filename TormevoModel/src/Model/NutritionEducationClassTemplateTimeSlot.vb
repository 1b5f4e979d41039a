Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Template Time Slot record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassTemplateTimeSlot
        Inherits ModelBase

        ''' <summary>
        ''' StartTime and EndTime sit beside the text StartTimeString and EndTimeString. They are
        ''' independent auto-properties, so setting one never updates the other.
        ''' </summary>
        Public Property StartTime As TimeSpan
        Public Property EndTime As TimeSpan
        ''' <summary>
        ''' NumberOfOpenAccessSlots, PercentageOfOpenAccess and OpenAccessSlots are separate values,
        ''' and none is derived from another here.
        ''' </summary>
        Public Property NumberOfOpenAccessSlots As Integer
        Public Property PercentageOfOpenAccess As Decimal
        Public Property NutritionEducationTopic As NutritionEducationTopic
        Public Property NumberOfConcurrentSlots As Integer
        Public Property AppointmentTypes As List(Of AppointmentType)
        Public Property MaximumCapacity As Integer
        Public Property Capacity As Integer
        Public Property StartTimeString As String
        Public Property EndTimeString As String
        ''' <summary>
        ''' A String, not System.DayOfWeek, so its spelling is not checked.
        ''' </summary>
        Public Property DayOfWeek As String
        Public Property OpenAccessSlots As Integer
        Public Property WICStaff As WICStaff
        Public Property LanguageSpoken As Lookup.LanguageSpoken
        Public Property CanHandleHighRisk As Boolean
        Public Property CanBeBookedOnline As Boolean
        ''' <summary>
        ''' TopicID and NutritionEducationTopic are both kept, and nothing here keeps them in step.
        ''' </summary>
        Public Property TopicID As Integer
        Public Property IsOverbookingSlot As Boolean
        Public Property NumberOfOverbookingSlots As Integer
        Public Property NutritionEducationClassTemplateTimeSlotAssets As List(Of NutritionEducationClassTemplateTimeSlotAsset)
        Public Property NutritionEducationClassTemplateTimeSlotSpecialNeeds As List(Of NutritionEducationClassTemplateTimeSlotSpecialNeed)
        ''' <summary>
        ''' Back reference to the owning template. It is not filled automatically.
        ''' </summary>
        Public Property NutritionEducationClassTemplate As NutritionEducationClassTemplate
    End Class
End Namespace
