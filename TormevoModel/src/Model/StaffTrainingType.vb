Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Training Type record, as the view models read it.
    ''' </summary>
    Public Class StaffTrainingType
        Inherits ModelBase

        Public Property DueDateInDays As Integer
        Public Property Description As String
        Public Property IsActive As Boolean
        Public Property IsContinuingEducation As Boolean
    End Class
End Namespace
