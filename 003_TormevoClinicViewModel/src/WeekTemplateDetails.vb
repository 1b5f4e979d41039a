''' <summary>
''' The days and time slots of one week of a clinic hours template.
''' </summary>
Public Class WeekTemplateDetails
    Inherits ViewModelBase
End Class
