Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template import appointment type record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateImportAppointmentType
        Inherits ModelBase

        ''' <summary>The appointment type of the source clinic.</summary>
        Public Property SourceAppointmentTypeID As Integer
        ''' <summary>
        ''' The destination clinic's type it maps to; Nothing asks the import to create one named
        ''' AppointmentTypeName from the source type (the import then sets it).
        ''' </summary>
        Public Property DestinationAppointmentTypeID As Integer?
        Public Property AppointmentTypeName As String

    End Class

End Namespace
