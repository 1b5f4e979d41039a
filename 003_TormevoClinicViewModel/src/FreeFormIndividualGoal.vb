''' <summary>
''' A free-form goal for one individual, with whether it is chosen.
''' </summary>
Public Class FreeFormIndividualGoal
    Inherits ViewModelBase
End Class
