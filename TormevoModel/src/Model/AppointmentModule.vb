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
            ' The import screen tags its rows with the first four below and picks them by the template
            ' names further down, so each carries the same text as the name it is picked by.
            <Tormevo.Framework.Attributes.StringEnumValue("Hours of Operation Template")> HoursOfOperation = 1
            <Tormevo.Framework.Attributes.StringEnumValue("Clinic Hours")> ClinicHoursTemplate = 2
            <Tormevo.Framework.Attributes.StringEnumValue("Number Based Appointment Template")> NumberBased = 3
            <Tormevo.Framework.Attributes.StringEnumValue("Number")> NumberBasedAppointmentTemplates = 4
            ResourceBased = 5
            <Tormevo.Framework.Attributes.StringEnumValue("Resource")> ResourceBasedAppointmentTemplates = 6
            Asset = 7
            <Tormevo.Framework.Attributes.StringEnumValue("Asset Template")> AssetType = 8
            <Tormevo.Framework.Attributes.StringEnumValue("Non-Employee Template")> NEClass = 9
            ' The names below carry the text the template import and history lists show and compare.
            ' The clinic hours and slot template screens pass ClinicHoursTemplate, NumberBasedAppointmentTemplates and
            ' ResourceBasedAppointmentTemplates to the template lists, which pick the templates by ClinicHours, Number and
            ' Resource: each pair is one kind.
            <Tormevo.Framework.Attributes.StringEnumValue("Clinic Hours")> ClinicHours = ClinicHoursTemplate
            <Tormevo.Framework.Attributes.StringEnumValue("Number")> Number = NumberBasedAppointmentTemplates
            <Tormevo.Framework.Attributes.StringEnumValue("Resource")> Resource = ResourceBasedAppointmentTemplates
            <Tormevo.Framework.Attributes.StringEnumValue("Nutrition Education Class")> NutritionEducationClass = 13
            <Tormevo.Framework.Attributes.StringEnumValue("Days Template")> DaysTemplate = 14
            <Tormevo.Framework.Attributes.StringEnumValue("Numbers Template")> NumbersTemplate = 15
            <Tormevo.Framework.Attributes.StringEnumValue("Asset Template")> AssetTemplate = 16
            <Tormevo.Framework.Attributes.StringEnumValue("Hours of Operation Template")> HoursOfOperationTemplate = 17
            <Tormevo.Framework.Attributes.StringEnumValue("Non-Employee Template")> NonEmployeeTemplate = 18
            <Tormevo.Framework.Attributes.StringEnumValue("Number Based Appointment Template")> NumberBasedAppointmentTemplate = 19
            <Tormevo.Framework.Attributes.StringEnumValue("Resource Based Appointment Template")> ResourceBasedAppointmentTemplate = 20
            <Tormevo.Framework.Attributes.StringEnumValue("Non-Working Date")> NonWorkingDate = 21
            <Tormevo.Framework.Attributes.StringEnumValue("Holiday")> Holiday = 22
            <Tormevo.Framework.Attributes.StringEnumValue("Non-Standard Clinic Hours")> NonStandardClinicHours = 23
            <Tormevo.Framework.Attributes.StringEnumValue("Working Resource")> WorkingResource = 24
            <Tormevo.Framework.Attributes.StringEnumValue("Working Order")> WorkingOrder = 25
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
            <Framework.Attributes.StringEnumValue("Not Yet Entered")> NotYetEntered = 1
            Attend = 2
            <Framework.Attributes.StringEnumValue("Attended")> Attended = 3
            Missed = 4
            Reschedule = 5
            <Framework.Attributes.StringEnumValue("Postponed/Cancelled")> PostponedCancelled = 6
            <Framework.Attributes.StringEnumValue("Previous Session")> PreviousSession = 7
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
