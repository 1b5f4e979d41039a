Namespace Tormevo.Model

    ''' <summary>
    ''' The appointment and template vocabulary the scheduling screens share. Types declared here
    ''' are also reachable as Tormevo.Model.X, since a module's members belong to its namespace.
    ''' </summary>
    Public Module AppointmentModule

        ''' <summary>
        ''' How long a template runs. The template lists compare it with AppointmentTemplateDurationTypeID.
        ''' </summary>
        Public Enum AppointmentTemplateDurationType
            Undefined = 0
            Day = 1
            Week = 2
            Session = 3
            Shift = 4
            SingleDayTemplates = Day
            WeekTemplates = Week
        End Enum

        ''' <summary>
        ''' The kinds of template kept by the template screens.
        ''' </summary>
        Public Enum TemplateType
            <Framework.Attributes.StringEnumValue("Hours of Operation Template")> HoursOfOperation = 1
            <Framework.Attributes.StringEnumValue("Clinic Hours Template")> ClinicHoursTemplate = 2
            <Framework.Attributes.StringEnumValue("Number Based Appointment Template")> NumberBased = 3
            <Framework.Attributes.StringEnumValue("Number Based Appointment Template")> NumberBasedAppointmentTemplates = 4
            <Framework.Attributes.StringEnumValue("Resource Based Appointment Template")> ResourceBased = 5
            <Framework.Attributes.StringEnumValue("Resource Based Appointment Template")> ResourceBasedAppointmentTemplates = 6
            <Framework.Attributes.StringEnumValue("Asset Template")> Asset = 7
            AssetType = 8
            <Framework.Attributes.StringEnumValue("Non Employee Template")> NEClass = 9
            <Framework.Attributes.StringEnumValue("Non Working Date")> NonWorkingDate = 10
            <Framework.Attributes.StringEnumValue("Holiday")> Holiday = 11
            <Framework.Attributes.StringEnumValue("Non Standard Clinic Hours")> NonStandardClinicHours = 12
            <Framework.Attributes.StringEnumValue("Working Resource")> WorkingResource = 13
            <Framework.Attributes.StringEnumValue("Working Order")> WorkingOrder = 14
            ' The names the template screens use for the kinds above.
            <Framework.Attributes.StringEnumValue("Hours of Operation Template")> HoursOfOperationTemplate = HoursOfOperation
            <Framework.Attributes.StringEnumValue("Clinic Hours Template")> ClinicHours = ClinicHoursTemplate
            <Framework.Attributes.StringEnumValue("Number Based Appointment Template")> Number = NumberBased
            <Framework.Attributes.StringEnumValue("Number Based Appointment Template")> NumbersTemplate = NumberBased
            <Framework.Attributes.StringEnumValue("Number Based Appointment Template")> NumberBasedAppointmentTemplate = NumberBasedAppointmentTemplates
            <Framework.Attributes.StringEnumValue("Resource Based Appointment Template")> Resource = ResourceBased
            <Framework.Attributes.StringEnumValue("Resource Based Appointment Template")> DaysTemplate = ResourceBased
            <Framework.Attributes.StringEnumValue("Resource Based Appointment Template")> ResourceBasedAppointmentTemplate = ResourceBasedAppointmentTemplates
            <Framework.Attributes.StringEnumValue("Asset Template")> AssetTemplate = Asset
            <Framework.Attributes.StringEnumValue("Non Employee Template")> NutritionEducationClass = NEClass
            <Framework.Attributes.StringEnumValue("Non Employee Template")> NonEmployeeTemplate = NEClass
        End Enum

        ''' <summary>
        ''' Where a nutrition education class stands.
        ''' </summary>
        Public Enum NutritionEducationClassMode
            Opened = 1
            PartiallyConducted = 2
            Complete = 3
            Canceled = 4
            NoShow = 5
        End Enum

        ''' <summary>
        ''' A participant's attendance at a nutrition education class.
        ''' </summary>
        Public Enum NutritionEducationStatus
            NotYetEntered = 1
            Attend = 2
            Attended = 3
            Missed = 4
            Reschedule = 5
            PostponedCancelled = 6
            PreviousSession = 7
            CompletedAttended = 8
            CompletedBrochure = 9
        End Enum

        ''' <summary>
        ''' The attendance statuses the class screens single out (ctNutritionEducationStatusID).
        ''' </summary>
        Public Enum NutritionEducationClassAttendeeStatus
            CancelledAttendee = NutritionEducationStatus.PostponedCancelled
        End Enum

        ''' <summary>
        ''' One row of a template list.
        ''' </summary>
        Public Class AppointmentTemplateListItem
            Public Property ID As Integer
            Public Property Name As String
            Public Property AppointmentTemplateDurationTypeID As Integer
            Public Property IsEnabled As Boolean
        End Class

    End Module

End Namespace
