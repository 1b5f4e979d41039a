' Keeps a shared lookup from each WIC category value to its display label, filled once by the
' shared constructor before the class is first used.
Imports Tormevo.Model
Public Class WomanCategoryVM
    Inherits ViewModelBase


    Public Shared ReadOnly Property WicCategories() As Dictionary(Of WicCategory, String)
        Get
            Return WomanCategoryVM.m_WicCategories
        End Get
    End Property

    Private Shared m_WicCategories As New Dictionary(Of WicCategory, String)

    ''' <summary>
    ''' Runs once per application domain. Dictionary.Add throws on a duplicate key, so each category
    ''' can appear only once.
    ''' </summary>
    Shared Sub New()
        WomanCategoryVM.m_WicCategories.Add(Model.WicCategory.Pregnant, "Pregnant woman")
        WomanCategoryVM.m_WicCategories.Add(Model.WicCategory.Breastfeeding, "Breastfeeding woman")
        WomanCategoryVM.m_WicCategories.Add(Model.WicCategory.NonBreastfeeding, "Non Breastfeeding woman")
    End Sub
End Class
