Namespace Tormevo.Model
    ''' <summary>
    ''' The discussion topic the family typed in, besides the listed ones it picked.
    ''' </summary>
    Public Class TelehealthDiscussionFreeFormTopic
        Public Property DiscussionTopicFreeForm As String
    End Class
End Namespace
