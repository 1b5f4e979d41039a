Namespace Tormevo.Model

    ''' <summary>
    ''' Comment thread record, as the view models read it.
    ''' </summary>
    Public Class CommentThread
        Inherits ModelBase

        ''' <summary>The thread's comments; none for a new thread (the comments screen lists them before saving it).</summary>
        Public Property Comments As New List(Of Comment)
        Public Property DisplayComment As String

        ''' <summary>Saves the thread; returns its ID (0 when it was not saved).</summary>
        Public Function AddOrUpdateCommentThread() As Integer
            ID = DataServicesFactory.GetCommonDataservice().SaveCommentThread(Me)
            Return ID
        End Function

        ''' <summary>Saves the comments into this thread; with Reload, Comments is read back from the server.</summary>
        Public Function AddOrUpdateComments(CommentsToSave As List(Of Comment), Reload As Boolean) As Boolean
            CommentsToSave.ForEach(Sub(c) c.CommentThreadID = ID)
            Dim ids As List(Of Integer) = DataServicesFactory.GetCommonDataservice().SaveComments(CommentsToSave)
            For i As Integer = 0 To CommentsToSave.Count - 1
                CommentsToSave(i).ID = ids(i)
            Next
            If Reload Then Comments = DataServicesFactory.GetCommonDataservice().GetComments(ID)
            Return True
        End Function

        ''' <summary>The family the comments are about.</summary>
        Public Property FamilyID As Integer

        ''' <summary>The member the comments are about; Nothing for the whole family.</summary>
        Public Property IndividualID As Integer?

        ''' <summary>The part of the participant record the comments belong to.</summary>
        Public Property ParticipantCommentType As ParticipantCommentType

    End Class

End Namespace
