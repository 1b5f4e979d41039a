Namespace Tormevo.Model

    ''' <summary>
    ''' Case investigator record, as the view models read it.
    ''' </summary>
    Public Class CaseInvestigator
        Inherits ModelBase

        Public Property AppUserID As Integer
        Public Property CaseInvestigationID As Integer

    End Class

End Namespace
