Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan goal record, as the view models read it.
    ''' </summary>
    Public Class CarePlanGoal
        Inherits ModelBase

        Public Property CanApplyToFamily As Boolean
        Public Property DisplayOrder As Integer
        Public Property Family As Family
        Public Property FamilyID As Integer?
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property WicCategories As List(Of WicCategory)

    End Class

End Namespace
