Namespace Tormevo.Model
    ''' <summary>
    ''' Participation Month record, as the view models read it.
    ''' </summary>
    Public Class ParticipationMonth
        Inherits ModelBase

        Public Property StartDate As Date
        Public Property Description As String
        Public Property EndDate As Date
        Public Property DaysInMonth As Integer
    End Class
End Namespace
