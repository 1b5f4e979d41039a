Namespace Tormevo.Model
    ''' <summary>
    ''' WicCategory values the view models compare against.
    ''' </summary>
    Public Enum WicCategory
        Pregnant
        Breastfeeding
        NonBreastfeeding
        Postpartum
        PostpartumOrBreastfeeding
        BreastfeedingPostpartum
        NonNursingPostpartum
        Infant
        Child
        Child_Participant
        BirthInfant
        Child1
        Child1_4
        Child5
        ' Other names the screens use for the categories above.
        BreastFeedingCategory = Breastfeeding
        InfantCategory = Infant
        PostPartumCategory = Postpartum
        PostPartumWomen = Postpartum
        Postpregnant = Postpartum
        PostPartumNonBreastfeeding = NonBreastfeeding
        Prenatal = Pregnant
    End Enum
End Namespace
