Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the care plan data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CarePlanDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICarePlanDataService)
        Implements Model.ICarePlanDataService

        ''' <summary>
        ''' Hands the fixed name "CarePlanService" to the base constructor. Each member below
        ''' forwards its arguments unchanged to the inherited Service and returns that call's result
        ''' as is. Nothing here validates, caches or catches, so any exception from the service call
        ''' reaches the caller directly.
        ''' </summary>
        Public Sub New()
            MyBase.New("CarePlanService")
        End Sub

        Public Function GetNutritionEducationTopics() As List(Of Model.NutritionEducationTopic) Implements Model.ICarePlanDataService.GetNutritionEducationTopics
            Return Service.GetNutritionEducationTopics()
        End Function

        ' Care plan goals and their assignments
        Public Function GetCarePlanGoal(ID As Integer) As Model.CarePlanGoal Implements Model.ICarePlanDataService.GetCarePlanGoal
            ' A missing or invalid ID gets no special handling here; what comes back for it is
            ' whatever the service returns.
            Return Service.GetCarePlanGoal(ID)
        End Function

        Public Function GetCarePlanGoalsByFamily(FamilyID As Integer) As List(Of Model.CarePlanGoal) Implements Model.ICarePlanDataService.GetCarePlanGoalsByFamily
            Return Service.GetCarePlanGoalsByFamily(FamilyID)
        End Function

        ''' <summary>
        ''' The Integer result is passed through untouched; no value is assigned back onto the
        ''' CarePlanGoal argument here.
        ''' </summary>
        Public Function SaveCarePlanGoal(CarePlanGoal As Model.CarePlanGoal) As Integer Implements Model.ICarePlanDataService.SaveCarePlanGoal
            Return Service.SaveCarePlanGoal(CarePlanGoal)
        End Function

        Public Sub DeleteCarePlanGoal(ID As Integer) Implements Model.ICarePlanDataService.DeleteCarePlanGoal
            Service.DeleteCarePlanGoal(ID)
        End Sub

        ''' <summary>
        ''' Both keys are nullable and go through as given, Nothing included, so passing one, both
        ''' or neither is decided by the service, not by this wrapper.
        ''' </summary>
        Public Function GetCarePlanGoalsAssigned(FamilyID As Integer?, IndividualID As Integer?) As List(Of Model.CarePlanGoalAssigned) Implements Model.ICarePlanDataService.GetCarePlanGoalsAssigned
            Return Service.GetCarePlanGoalsAssigned(FamilyID, IndividualID)
        End Function

        ''' <summary>
        ''' The whole list goes over in one call rather than item by item. The returned integers
        ''' come straight from the service, and nothing here pairs them with the input items.
        ''' </summary>
        Public Function SaveCarePlanGoalsAssigned(Assigned As List(Of Model.CarePlanGoalAssigned)) As List(Of Integer) Implements Model.ICarePlanDataService.SaveCarePlanGoalsAssigned
            Return Service.SaveCarePlanGoalsAssigned(Assigned)
        End Function

        ''' <summary>
        ''' As a Sub it reports nothing back; a failure shows up only as an exception from the
        ''' service call.
        ''' </summary>
        Public Sub DeleteCarePlanGoalAssigned(ID As Integer) Implements Model.ICarePlanDataService.DeleteCarePlanGoalAssigned
            Service.DeleteCarePlanGoalAssigned(ID)
        End Sub

        Public Function SaveCarePlanStatement(Statement As Model.CarePlanStatement) As Integer Implements Model.ICarePlanDataService.SaveCarePlanStatement
            Return Service.SaveCarePlanStatement(Statement)
        End Function

        ''' <summary>
        ''' Unlike GetCarePlanGoalsAssigned, both keys here are plain Integers, so a caller cannot
        ''' leave either one out with Nothing.
        ''' </summary>
        Public Function GetCarePlanStatements(FamilyID As Integer, IndividualID As Integer) As List(Of Model.CarePlanStatement) Implements Model.ICarePlanDataService.GetCarePlanStatements
            Return Service.GetCarePlanStatements(FamilyID, IndividualID)
        End Function

    End Class

End Namespace
