Namespace Tormevo.Model

    Partial Public Module AppointmentModule

        ''' <summary>The nutrition education type ID of the topics taught in classes.</summary>
        Public Const NutritionEducationClassTypeID As Integer = 1

        ''' <summary>The active nutrition education topics taught in classes (of the class type).</summary>
        Public Function GetNutritionEducationTopicsByClassType() As IList(Of NutritionEducationTopic)
            Return If(NutritionEducationTopic.GetNutritionEducationTopics(), New List(Of NutritionEducationTopic)) _
                .Where(Function(t) t.IsActive AndAlso t.NutritionEducationTypeID = NutritionEducationClassTypeID).ToList()
        End Function

    End Module

End Namespace
