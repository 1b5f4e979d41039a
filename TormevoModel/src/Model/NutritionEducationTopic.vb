Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Topic record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationTopic
        Inherits ModelBase

        ''' <summary>
        ''' Save fills each category's ctWICCategoryID from its WicCategory before storing; a
        ''' Nothing list is treated as empty by the save.
        ''' </summary>
        Public Property NutritionEducationTopicCategories As List(Of NutritionEducationTopicCategory)
        Public Property Subject As String
        Public Property IsFamilyTopic As Boolean
        Public Property NutritionEducationTopicMethods As List(Of NutritionEducationTopicMethod)
        Public Property NutritionEducationTopicProviders As List(Of NutritionEducationTopicProvider)
        Public Property Description As String
        Public Property IsActive As Boolean
        Public Property Type As Lookup.NutritionEducationType
        ''' <summary>
        ''' This ID is overwritten from Type.ID on save whenever Type is set; with Type Nothing the
        ''' ID stored is whatever this property already holds.
        ''' </summary>
        Public Property NutritionEducationTypeID As Integer
        Public Property Clinic As Clinic
        Public Shared Function GetNutritionEducationTopicByID(ID As Integer) As NutritionEducationTopic
            Return DataServicesFactory.GetAppointmentDataService().GetNutritionEducationTopicByID(ID)
        End Function

        Public Shared Function GetNutritionEducationTopics() As IList(Of NutritionEducationTopic)
            Return DataServicesFactory.GetAppointmentDataService().GetNutritionEducationTopics()
        End Function
        ''' <summary>Stores the topic (new, or changed) with its methods (each by ID too), categories (each by its WIC category's ID too) and providers; True when stored.</summary>
        Public Function SaveOrUpdateNutritionEducationTopic() As Boolean
            ' The IDs are copied from the picked lookups first so the data service stores IDs that
            ' match them; providers are passed as they stand.
            If Type IsNot Nothing Then NutritionEducationTypeID = Type.ID
            ' The If(…, New List) fallback lets a Nothing list skip the loop, and entries whose
            ' Method is Nothing keep their current MethodID.
            For Each topicMethod In If(NutritionEducationTopicMethods, New List(Of NutritionEducationTopicMethod)).Where(Function(m) m.Method IsNot Nothing)
                topicMethod.MethodID = topicMethod.Method.ID
            Next
            For Each topicCategory In If(NutritionEducationTopicCategories, New List(Of NutritionEducationTopicCategory)).Where(Function(c) c.WicCategory IsNot Nothing)
                topicCategory.ctWICCategoryID = topicCategory.WicCategory.ID
            Next
            ' ID takes the service's result even when it is not positive, so a return of 0 sets ID
            ' to 0 and the method returns False.
            ID = DataServicesFactory.GetAppointmentDataService().SaveNutritionEducationTopic(Me)
            Return ID > 0
        End Function

    End Class
End Namespace
