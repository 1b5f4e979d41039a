''' <summary>
''' One care plan goal offered for the family as a whole, with whether it is chosen.
''' </summary>
Public Class FamilyGoal
    Inherits SelectableGoal

    Public Property CarePlanGoal As Model.CarePlanGoal

    ''' <summary>The care plan goal's ID, matched against the goals already assigned.</summary>
    Public ReadOnly Property ID As Integer
        Get
            Return CarePlanGoal.ID
        End Get
    End Property
    Public Sub New()
    End Sub

    ''' <summary>The row of that care plan goal, not chosen.</summary>
    Public Sub New(ByVal Goal As Model.CarePlanGoal)
        CarePlanGoal = Goal
    End Sub

End Class
