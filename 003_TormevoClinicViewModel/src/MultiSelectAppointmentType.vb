Partial Public Class MultiSelectAppointmentType

    ''' <summary>The appointment type this selectable row stands for.</summary>
    Private m_AppointmentTypeModel As AppointmentType

End Class
