Namespace Tormevo.Model

    ''' <summary>
    ''' Care plans and nutrition education.
    ''' </summary>
    <ServiceContract()>
    Public Interface ICarePlanDataService

        <OperationContract()>
        Function GetNutritionEducationTopics() As List(Of NutritionEducationTopic)


        ' Care plan goals and their assignments
        <OperationContract()>
        Function GetCarePlanGoal(ID As Integer) As CarePlanGoal

        ''' <summary>The goals open to the family: the general ones and the family's own free-form ones.</summary>
        <OperationContract()>
        Function GetCarePlanGoalsByFamily(FamilyID As Integer) As List(Of CarePlanGoal)

        <OperationContract()>
        Function SaveCarePlanGoal(CarePlanGoal As CarePlanGoal) As Integer

        <OperationContract()>
        Sub DeleteCarePlanGoal(ID As Integer)

        ''' <summary>The goals assigned to the family as a whole (IndividualID Nothing) or to that individual.</summary>
        <OperationContract()>
        Function GetCarePlanGoalsAssigned(FamilyID As Integer?, IndividualID As Integer?) As List(Of CarePlanGoalAssigned)

        ''' <summary>Saves the assignments; returns their IDs in order.</summary>
        <OperationContract()>
        Function SaveCarePlanGoalsAssigned(Assigned As List(Of CarePlanGoalAssigned)) As List(Of Integer)

        <OperationContract()>
        Sub DeleteCarePlanGoalAssigned(ID As Integer)

        ''' <summary>Stores a care plan summary statement; returns its ID.</summary>
        <OperationContract()>
        Function SaveCarePlanStatement(Statement As CarePlanStatement) As Integer

        ''' <summary>The summary statements of that family (FamilyID above 0) or else of that individual, by statement date.</summary>
        <OperationContract()>
        Function GetCarePlanStatements(FamilyID As Integer, IndividualID As Integer) As List(Of CarePlanStatement)

    End Interface

End Namespace
