Namespace Tormevo.Model
    ''' <summary>
    ''' WicCategory values the view models compare against. Each stored category's value is the ID
    ''' of its WIC category (Lookup.WICCategory, ctWICCategoryID): 1 pregnant, 2 breastfeeding,
    ''' 3 postpartum (non-breastfeeding), 4 infant, 5 child; the other names the screens use either
    ''' stand for one of these or take a value that no WIC category has.
    ''' ToString gives the name that Enum's binary search over the values finds (equal values in the
    ''' order declared); each stored category's own name stands where that search finds it, its other
    ''' names around it, so ToString gives that name (the seeded category's CategoryCode).
    ''' </summary>
    Public Enum WicCategory
        ' A new individual's category before one is set (the services send an enum value by its name, so 0 needs one).
        None = 0
        Pregnant = 1
        Prenatal = 1
        BreastFeedingCategory = 2
        Breastfeeding = 2
        BreastfeedingPostpartum = 2
        PostpartumOrBreastfeeding = 2
        Postpartum = 3
        PostPartumCategory = 3
        PostPartumWomen = 3
        NonBreastfeeding = 3
        Postpregnant = 3
        PostPartumNonBreastfeeding = 3
        NonNursingPostpartum = 3
        InfantCategory = 4
        BirthInfant = 4
        Infant = 4
        Child_Participant = 5
        Child1_4 = 5
        Child = 5
        ' Names of no stored category.
        Child1 = 6
        Child5 = 7
    End Enum
End Namespace
