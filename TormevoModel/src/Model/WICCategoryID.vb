Namespace Tormevo.Model

    ''' <summary>
    ''' The IDs of the WIC categories (ctWICCategoryID): 1 pregnant, 2 breastfeeding, 3
    ''' postpartum, 4 infant, 5 child.
    ''' </summary>
    Public Enum WICCategoryID
        Pregnant = 1
        Breastfeeding = 2
        Postpartum = 3
        Infant = 4
        Child = 5
    End Enum

End Namespace
