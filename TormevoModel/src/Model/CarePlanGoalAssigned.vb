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
        Public Property AssignedDate As Date

        ''' <summary>Every goal ever assigned to the individual, reached or not.</summary>
        Public Shared Function GetCarePlanGoalAssignedHistoryForIndividual(Individual As Individual) As List(Of CarePlanGoalAssigned)
            ' Passing Nothing for the family makes the service select by individual only;
            ' Individual must not be Nothing.
            Return DataServicesFactory.GetCarePlanDataService().GetCarePlanGoalsAssigned(Nothing, Individual.ID)
        End Function

        ''' <summary>The individual's goals still open (no outcome yet).</summary>
        Public Shared Function GetCarePlanGoalAssignedForIndividual(Individual As Individual) As List(Of CarePlanGoalAssigned)
            ' Open goals are filtered in memory: a goal counts as open only when
            ' CarePlanGoalOutcome is Nothing, and OutcomeDate is not consulted.
            Return GetCarePlanGoalAssignedHistoryForIndividual(Individual).Where(Function(a) a.CarePlanGoalOutcome Is Nothing).ToList()
        End Function

        Public Shared Function GetCarePlanGoalAssignedHistoryForFamily(Family As Family) As List(Of CarePlanGoalAssigned)
            ' Passing Nothing for the individual makes the service select by family only.
            Return DataServicesFactory.GetCarePlanDataService().GetCarePlanGoalsAssigned(Family.ID, Nothing)
        End Function

        Public Shared Function GetCarePlanGoalAssignedForFamily(Family As Family) As List(Of CarePlanGoalAssigned)
            ' This uses the same in-memory open-goal filter as the individual version: no outcome
            ' means still open.
            Return GetCarePlanGoalAssignedHistoryForFamily(Family).Where(Function(a) a.CarePlanGoalOutcome Is Nothing).ToList()
        End Function

        ''' <summary>Saves the assignments, giving new ones their IDs.</summary>
        Public Shared Sub AddOrUpdateCarePlanGoalAssignedAll(Assigned As List(Of CarePlanGoalAssigned))
            ' The service returns the IDs in list order, and they are paired back by position. The
            ' ID list must be at least as long as Assigned; for two assignments and IDs {41, 42},
            ' Assigned(0) gets 41 and Assigned(1) gets 42.
            Dim ids As List(Of Integer) = DataServicesFactory.GetCarePlanDataService().SaveCarePlanGoalsAssigned(Assigned)
            For i As Integer = 0 To Assigned.Count - 1
                Assigned(i).ID = ids(i)
            Next
        End Sub

        Public Sub Save()
            ' Wrapping Me in a one-item list lets a single save reuse the bulk path, which also
            ' writes the new ID back onto Me.
            AddOrUpdateCarePlanGoalAssignedAll(New List(Of CarePlanGoalAssigned) From {Me})
        End Sub

        ''' <summary>
        ''' This deletes by the ID argument, not by this instance's ID.
        ''' </summary>
        Public Sub DeleteCarePlanGoalAssigned(ID As Integer)
            DataServicesFactory.GetCarePlanDataService().DeleteCarePlanGoalAssigned(ID)
        End Sub

        ''' <summary>Copies what was assigned (goal, family, individual, dates, outcome) into Target; not the ID.</summary>
        Public Sub CopyValuesTo(Target As CarePlanGoalAssigned)
            ' These are reference copies, so Target shares the goal, family and individual objects
            ' with this record instead of getting copies.
            Target.CarePlanGoal = CarePlanGoal
            Target.CarePlanGoalID = CarePlanGoalID
            Target.CarePlanGoalOutcome = CarePlanGoalOutcome
            Target.Description = Description
            Target.Family = Family
            Target.FamilyID = FamilyID
            Target.Individual = Individual
            Target.IndividualID = IndividualID
            Target.AssignedDate = AssignedDate
            Target.OutcomeDate = OutcomeDate
            Target.TargetDate = TargetDate
        End Sub

    End Class

End Namespace
