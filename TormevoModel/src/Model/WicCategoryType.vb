Namespace Tormevo.Model

    ''' <summary>IDs of the WIC categories (Lookup.WICCategory.ID, Application.WICCategoryID).</summary>
    Public Enum WicCategoryType
        Pregnancy = 1
        Child_Participant = 5
    End Enum

End Namespace
