Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload clinic record, as the view models read it.
    ''' </summary>
    Public Class CaseloadClinic
        Inherits ModelBase

    End Class

End Namespace
