Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment type wic category record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTypeWicCategory
        Inherits ModelBase

        Public Property AppointmentTypeID As Integer
        Public Property ctWICCategoryID As Integer

    End Class

End Namespace
