' Yes/no question whose answer has three states: Nothing for unanswered, otherwise True or False
' parsed from the stored text.
Namespace SimpleXMLQuestions

    Public Class BooleanQuestion
        Inherits Question

        ''' <summary>
        ''' Create a new BooleanQuestion.
        ''' </summary>
        ''' <param name="InID">Question ID</param>
        ''' <param name="InText">Question Text</param>
        Public Sub New(InID As Integer, InText As String, InAnswer As String)
            MyBase.New(InID, InText, QuestionTypes.YesNo)

            If String.IsNullOrEmpty(InAnswer) Then
                Answer = Nothing
            Else
                ' Only "0" means No; any other non-empty text, such as "1" or "Y", means Yes.
                Answer = (InAnswer <> "0")
            End If
        End Sub

#Region " Properties "

        Public Property Answer As Boolean?

#End Region

    End Class

End Namespace
