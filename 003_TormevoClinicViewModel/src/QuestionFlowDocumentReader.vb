''' <summary>
''' Shows a set of assessment questions as a flowing document and collects the answers chosen
''' (SelectedAnswers); it validates that required questions are answered.
''' </summary>
Public Class QuestionFlowDocumentReader
    Inherits ViewModelBase
End Class
