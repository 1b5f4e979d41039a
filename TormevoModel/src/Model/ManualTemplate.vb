Namespace Tormevo.Model
    ''' <summary>
    ''' Manual Template record, as the view models read it.
    ''' </summary>
    Public Class ManualTemplate
        Inherits ModelBase

        Public Property FoodClassificationID As Integer?
        Public Property Name As String
        Public Shared Function GetAllManualTemplateTypes() As List(Of ManualTemplate)
            Return DataServicesFactory.GetFoodDataService().GetAllManualTemplateTypes()
        End Function
        ''' <summary>True for the templates of the standard food packages.</summary>
        Public Property IsStandardPackage As Boolean

    End Class
End Namespace
