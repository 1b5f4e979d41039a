''' <summary>
''' The questions and answers of a family assessment contact.
''' </summary>
Public Class FamilyAssessmentContactContent
    Inherits ViewModelBase
End Class
