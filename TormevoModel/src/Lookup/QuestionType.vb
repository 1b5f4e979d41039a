Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Question Type lookup value, as the view models read it.
    ''' </summary>
    Public Class QuestionType
        Inherits LookupBase

        Public Property QuestionTypeID As Integer
    End Class
End Namespace
