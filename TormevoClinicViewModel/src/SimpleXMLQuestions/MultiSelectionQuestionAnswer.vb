' One option of a multiple-choice question, with its ID, label and selection state.
Namespace SimpleXMLQuestions

    Public Class MultiSelectionQuestionAnswer

#Region " Properties "

        Public Property ID As Integer
        Public Property Text As String
        Public Property IsSelected As Boolean

#End Region

    End Class

End Namespace
