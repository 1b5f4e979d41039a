''' <summary>
''' One time slot of a clinic hours template: its day of the week and start and end times.
''' </summary>
Public Class ClinicHoursTemplateTimeSlotVM
    Inherits ViewModelBase
End Class
