Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan goal assigned record, as the view models read it.
    ''' </summary>
    Public Class CarePlanGoalAssigned
        Inherits ModelBase

        Public Property CarePlanGoal As CarePlanGoal
        Public Property CarePlanGoalID As Integer
        Public Property CarePlanGoalOutcome As Lookup.CarePlanGoalOutcome
        Public Property Description As Object
        Public Property Family As Family
        Public Property FamilyID As Integer
        Public Property Individual As Individual
        Public Property IndividualID As Integer
        Public Property OutcomeDate As Date
        Public Property TargetDate As Date

    End Class

End Namespace
