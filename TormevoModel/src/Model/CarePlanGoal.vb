Namespace Tormevo.Model

    ''' <summary>
    ''' Care plan goal record, as the view models read it.
    ''' </summary>
    Public Class CarePlanGoal
        Inherits ModelBase

        Public Property CanApplyToFamily As Boolean
        Public Property DisplayOrder As Integer
        Public Property Family As Family
        Public Property FamilyID As Integer?
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property WicCategories As List(Of WicCategory)

        ''' <summary>
        ''' This goes straight to the care plan data service by ID; it does no caching or filtering
        ''' here.
        ''' </summary>
        Public Shared Function GetCarePlanGoal(ID As Integer) As CarePlanGoal
            Return DataServicesFactory.GetCarePlanDataService().GetCarePlanGoal(ID)
        End Function

        Public Shared Function GetCarePlanGoalsByFamily(FamilyID As Integer) As List(Of CarePlanGoal)
            Return DataServicesFactory.GetCarePlanDataService().GetCarePlanGoalsByFamily(FamilyID)
        End Function

        ''' <summary>Saves the goal; returns its ID.</summary>
        Public Function Save() As Integer
            ' The returned ID is not assigned to this instance, so the caller must set ID itself
            ' to keep a new goal tied to its stored row.
            Return DataServicesFactory.GetCarePlanDataService().SaveCarePlanGoal(Me)
        End Function

        ''' <summary>
        ''' This deletes by this record's current ID; the object stays usable in memory afterwards.
        ''' </summary>
        Public Sub Delete()
            DataServicesFactory.GetCarePlanDataService().DeleteCarePlanGoal(ID)
        End Sub

    End Class

End Namespace
