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
    End Enum
End Namespace
