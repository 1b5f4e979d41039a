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
        Public Shared Function GetAppUsersByRole(ID As Integer) As Object
            Return DataServicesFactory.GetInventoryDataService().GetAppUsersByRole(ID)
        End Function
    End Class
End Namespace
