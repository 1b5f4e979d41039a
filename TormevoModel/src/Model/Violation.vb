Namespace Tormevo.Model
    ''' <summary>
    ''' Violation record, as the view models read it.
    ''' </summary>
    Public Class Violation
        Inherits ModelBase

        Public Property ShortDescription As String
        Public Property ViolationPenalties As List(Of ViolationPenalty)
        Public Property IsActive As Boolean
        Public Property Description As String
        Public Property ctViolationTypeID As Integer
        Public Property Category As String
        Public Property ReviewPeriod As Integer
        Public Property TipCode As String
        Public Property IdDisplay As String
        Public Property ViolationTypeName As String
    End Class
End Namespace
