Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic contact person record, as the view models read it.
    ''' </summary>
    Public Class ClinicContactPerson
        Inherits ModelBase

    End Class

End Namespace
