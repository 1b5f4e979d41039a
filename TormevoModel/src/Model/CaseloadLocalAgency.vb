Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload local agency record, as the view models read it.
    ''' </summary>
    Public Class CaseloadLocalAgency
        Inherits ModelBase

    End Class

End Namespace
