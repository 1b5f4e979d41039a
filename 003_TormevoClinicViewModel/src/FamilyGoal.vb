''' <summary>
''' One care plan goal offered for the family as a whole, with whether it is chosen.
''' </summary>
Public Class FamilyGoal
    Inherits ViewModelBase
End Class
