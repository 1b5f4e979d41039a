Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment answer record, as the view models read it.
    ''' </summary>
    Public Class AssessmentAnswer
        Inherits ModelBase

    End Class

End Namespace
