Namespace Tormevo.Model
    ''' <summary>
    ''' Nutritional Education Provider record, as the view models read it.
    ''' </summary>
    Public Class NutritionalEducationProvider
        Inherits ModelBase

        Public Property IsIntegrated As Boolean
        Public Property Name As String
        Public Property Description As String
        Public Property WebsiteURL As String
        Public Property IsActive As Boolean
        Public Shared Function GetNutritionEducationProviders() As List(Of NutritionalEducationProvider)
            Return DataServicesFactory.GetAppointmentDataService().GetNutritionEducationProviders()
        End Function
        ''' <summary>Stores the provider (new, or changed); True when stored.</summary>
        Public Function SaveOrUpdateNutritionEducationProvider() As Boolean
            ID = DataServicesFactory.GetAppointmentDataService().SaveNutritionEducationProvider(Me)
            Return ID > 0
        End Function

    End Class
End Namespace
