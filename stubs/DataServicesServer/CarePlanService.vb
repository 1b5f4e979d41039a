''' <summary>
''' Stand-in for the care plan service: nutrition education topics kept in the store.
''' </summary>
Public Class CarePlanService
    Implements ICarePlanDataService

    Public Function GetNutritionEducationTopics() As List(Of NutritionEducationTopic) Implements ICarePlanDataService.GetNutritionEducationTopics
        Return Table(Of NutritionEducationTopic).All()
    End Function

    ' Care plan goals and their assignments
    Public Function GetCarePlanGoal(ID As Integer) As CarePlanGoal Implements ICarePlanDataService.GetCarePlanGoal
        Return Table(Of CarePlanGoal).Find(ID)
    End Function

    Public Function GetCarePlanGoalsByFamily(FamilyID As Integer) As List(Of CarePlanGoal) Implements ICarePlanDataService.GetCarePlanGoalsByFamily
        Return Table(Of CarePlanGoal).Where(Function(g) Not g.FamilyID.HasValue OrElse g.FamilyID.Value = FamilyID)
    End Function

    Public Function SaveCarePlanGoal(CarePlanGoal As CarePlanGoal) As Integer Implements ICarePlanDataService.SaveCarePlanGoal
        Return Table(Of CarePlanGoal).Save(CarePlanGoal)
    End Function

    Public Sub DeleteCarePlanGoal(ID As Integer) Implements ICarePlanDataService.DeleteCarePlanGoal
        Table(Of CarePlanGoal).Remove(ID)
    End Sub

    Public Function GetCarePlanGoalsAssigned(FamilyID As Integer?, IndividualID As Integer?) As List(Of CarePlanGoalAssigned) Implements ICarePlanDataService.GetCarePlanGoalsAssigned
        Return Table(Of CarePlanGoalAssigned).Where(Function(a) If(IndividualID.HasValue, a.IndividualID = IndividualID.Value, a.FamilyID = FamilyID.GetValueOrDefault() AndAlso a.IndividualID = 0))
    End Function

    Public Function SaveCarePlanGoalsAssigned(Assigned As List(Of CarePlanGoalAssigned)) As List(Of Integer) Implements ICarePlanDataService.SaveCarePlanGoalsAssigned
        Return Assigned.Select(Function(a) Table(Of CarePlanGoalAssigned).Save(a)).ToList()
    End Function

    Public Sub DeleteCarePlanGoalAssigned(ID As Integer) Implements ICarePlanDataService.DeleteCarePlanGoalAssigned
        Table(Of CarePlanGoalAssigned).Remove(ID)
    End Sub

    ''' <summary>Stores a care plan summary statement; returns its ID.</summary>
    Public Function SaveCarePlanStatement(Statement As CarePlanStatement) As Integer Implements ICarePlanDataService.SaveCarePlanStatement
        Return Table(Of CarePlanStatement).Save(Statement)
    End Function

    ''' <summary>The summary statements of that family (FamilyID above 0) or else of that individual, by statement date.</summary>
    Public Function GetCarePlanStatements(FamilyID As Integer, IndividualID As Integer) As List(Of CarePlanStatement) Implements ICarePlanDataService.GetCarePlanStatements
        Return Table(Of CarePlanStatement).Where(Function(s) If(FamilyID > 0, s.FamilyID = FamilyID, s.IndividualID = IndividualID)).OrderBy(Function(s) s.StatementDate).ToList()
    End Function

End Class
