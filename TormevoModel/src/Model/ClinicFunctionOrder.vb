Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic function order record, as the view models read it.
    ''' </summary>
    Public Class ClinicFunctionOrder
        Inherits ModelBase

    End Class

End Namespace
