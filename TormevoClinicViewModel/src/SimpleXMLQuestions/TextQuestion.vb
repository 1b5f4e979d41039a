' Free-text question: the constructor's long flag picks the LongText or ShortText type, and the
' answer is kept as given, Nothing included.
Namespace SimpleXMLQuestions

    Public Class TextQuestion
        Inherits Question

        Public Sub New(InID As Integer, InText As String, InAnswer As String, InIsLong As Boolean)
            MyBase.New(InID, InText, If(InIsLong, QuestionTypes.LongText, QuestionTypes.ShortText))
            Answer = InAnswer
        End Sub

#Region " Properties "

        Public Property Answer As String

#End Region

    End Class

End Namespace
