Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Health Condition lookup value, as the view models read it.
    ''' </summary>
    Public Class HealthCondition
        Inherits LookupBase

        Public Property CommentThreadID As Integer?
        Public Property CommentTitle As String
        ' What Configuration.GetCleanCopyOfHealthConditions sorts by.
        ''' <summary>1 pregnancy-induced, 2 nutrition-related (postpartum).</summary>
        Public Property HealthConditionTypeID As Integer
        ''' <summary>The categories the condition applies to; Nothing for all.</summary>
        Public Property WicCategories As List(Of Tormevo.Model.WicCategory)

        Public Function Copy() As HealthCondition
            Return DirectCast(MemberwiseClone(), HealthCondition)
        End Function
    End Class
End Namespace
