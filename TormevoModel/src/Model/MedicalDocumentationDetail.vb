Namespace Tormevo.Model
    ''' <summary>
    ''' One food subcategory a medical documentation prescribes.
    ''' </summary>
    Public Class MedicalDocumentationDetail
        Inherits ModelBase

        ''' <summary>The medical documentation the line belongs to.</summary>
        Public Property MedicalDocumentationID As Integer
        ''' <summary>The prescribed food subcategory.</summary>
        Public Property FoodSubcategoryID As Integer
    End Class
End Namespace
