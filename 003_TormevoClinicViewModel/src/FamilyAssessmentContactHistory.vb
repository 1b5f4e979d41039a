''' <summary>
''' The earlier family assessment contacts of a family.
''' </summary>
Public Class FamilyAssessmentContactHistory
    Inherits ViewModelBase
End Class
