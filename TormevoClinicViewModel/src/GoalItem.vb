''' <summary>
''' One cell of the individual goals grid: a care plan goal for one family member, ticked when the
''' goal is to be assigned to that individual.
''' </summary>
Public Class GoalItem
    Inherits SelectableGoal

    Public Property Goal As CarePlanGoalVM
    Public Property Individual As Model.Individual
End Class
