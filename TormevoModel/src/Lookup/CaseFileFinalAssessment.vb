Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Case file final assessment lookup item.
    ''' </summary>
    Public Class CaseFileFinalAssessment
        Inherits LookupBase

    End Class

End Namespace
