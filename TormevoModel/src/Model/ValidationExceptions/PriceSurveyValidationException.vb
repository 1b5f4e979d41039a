Namespace Tormevo.Model.ValidationExceptions
    ''' <summary>
    ''' Thrown when a price survey breaks a submission rule; the message tells the user which part.
    ''' </summary>
    Public Class PriceSurveyValidationException
        Inherits Exception

        Public ReadOnly Property PriceSurveySubmissionRule As PriceSurvey.PriceSurveySubmissionRule

        Public Sub New(Rule As PriceSurvey.PriceSurveySubmissionRule, Message As String)
            MyBase.New(Message)
            PriceSurveySubmissionRule = Rule
        End Sub
    End Class
End Namespace
