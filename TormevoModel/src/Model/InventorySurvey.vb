Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Survey record, as the view models read it.
    ''' </summary>
    Public Class InventorySurvey
        Inherits ModelBase

        Public Property OpenedDate As Date
        Public Property CompletedDate As Date
        Public Property InventorySurveyAssessment As Lookup.InventorySurveyAssessment
        Public Property SurveyStatus As Lookup.InventorySurveyStatus
        Public Property CompletedByAppUserID As Integer?
        ''' <summary>The users assigned the role of that ID (at any location).</summary>
        Public Shared Function GetAppUsersByRole(ID As Integer) As List(Of AppUser)
            Return DataServicesFactory.GetInventoryDataService().GetAppUsersByRole(ID)
        End Function
    End Class
End Namespace
