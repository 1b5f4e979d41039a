Namespace Tormevo.Model

    ''' <summary>
    ''' Family assessment contact record, as the view models read it.
    ''' </summary>
    Public Class FamilyAssessmentContact
        Inherits ModelBase

        Public Property ContactDate As Date
        Public Property ContactStaffAppUser As AppUser
        Public Property Family As Family
        ''' <summary>The assessment's answers; Nothing where the question was not answered.</summary>
        Public Property HasSmokerInHouse As Boolean?
        Public Property HasAdequateHouseholdFoodStorageAndPreparation As Boolean?
        Public Property HasHouseholdFoodInsecurity As Boolean?

    End Class

End Namespace
