''' <summary>
''' The care plan goals that can be assigned to each individual of a family, and those assigned.
''' </summary>
Public Class AvailableIndividualGoalItems
    Inherits ViewModelBase
End Class
